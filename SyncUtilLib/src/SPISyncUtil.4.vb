' Takes the user through a database upgrade and builds part of a new database's schema.
' AskToUpgrade asks for consent through message boxes, then lets the user either supply an empty
' target database or confirm a copy into a new Jet or SQL Server database. It records the outcome
' in the shared fields CopyToExistingDB, NewDBFormat, NewDataSource, NewSQLServer and
' NewSQLDatabase. SPI_CreateDBRelationships and SPI_CreateDBQueries add relationships and stored
' procedures through an SPIAdoXUtility and report progress through SPI_CreateDBStatus.
' AskToUpgrade and the two schema routines each pair cSPI.SPI_RoutinePush with SPI_RoutinePop on
' the handle it returns.
Partial Public Class SPISyncUtil
    Implements IDisposable

    ''' <summary>
    ''' Returns True only when the user agrees to proceed and, if a supplied target was chosen, that
    ''' target opened with no tables. Every early exit jumps to ExitOpenNewDB with bOK still False,
    ''' so the routine handle is still popped on those paths.
    ''' </summary>
    Private Function AskToUpgrade(Optional ByRef NewDatabase As Boolean = True) As Boolean
        Dim bOK As Boolean = False
        Dim UpgradeTodo As MsgBoxResult
        Dim PrevDB As SPIDBLib.SPIAdoNet
        Dim handle As Integer = cSPI.SPI_RoutinePush("SPISyncUtil.AskToUpgrade", -2)

        'If we are creating a new database then ask the form open dialog.
        If NewDatabase Then
            ' Cleared first, so the supplied-database branch can set it to True only after the
            ' target passes the emptiness check.
            CopyToExistingDB = False
            UpgradeTodo = cSPI.SPIMsgBox(String.Format("You are about to upgrade your database for your new version of {0}. ", cSPI.ProductName) & _
                "You will have the option to automatically create a new database or to manually create an empty database to become your new database. A backup copy of your existing database will be preserved. " & vbCrLf & vbCrLf & _
                "Would you like to proceed with the upgrade? ", _
                MsgBoxStyle.YesNo, "", MsgBoxResult.Cancel)

            ' Declining here ends the upgrade at once and returns False.
            If (UpgradeTodo = MsgBoxResult.No) Then GoTo ExitOpenNewDB

            UpgradeTodo = cSPI.SPIMsgBox("Would you like to supply your own empty database to become the updated database? ", _
                              MsgBoxStyle.YesNo, "", MsgBoxResult.Cancel)
            If (UpgradeTodo = MsgBoxResult.Yes) Then
                ' The open form fills in whatever object is held in cAdoNet. A fresh SPIAdoNet is
                ' swapped in so the user's choice is captured without disturbing the current
                ' connection, which is restored from PrevDB.
                PrevDB = cAdoNet
                cAdoNet = New SPIDBLib.SPIAdoNet(cSPI)
                Dim cFrmTemp As FSPIDatabaseOpen2 = New FSPIDatabaseOpen2()
                cFrmTemp.OpenExistingDB()
                cFrmTemp.Dispose()
                cFrmTemp = Nothing
                ' The chosen target's format decides which of the New* fields are filled. The
                ' fields for the other format are blanked so later code sees only one connection
                ' kind.
                If (cAdoNet.IsJet) Then
                    NewDBFormat = "Jet"
                    NewDataSource = cAdoNet.JetPath
                    NewSQLServer = ""
                    NewSQLDatabase = ""
                Else
                    NewDBFormat = "SQL"
                    NewDataSource = ""
                    NewSQLServer = cAdoNet.SQLServerName
                    NewSQLDatabase = cAdoNet.SQLDBName
                End If
                Dim TmpAdoNet As SPIDBLib.SPIAdoNet = cAdoNet
                ' cAdoNet goes back to the current database before anything can fail. The chosen
                ' target lives on only in TmpAdoNet, which is disposed on every path below.
                cAdoNet = PrevDB

                ' Make sure we have a connect string
                If Len(NewDataSource) = 0 AndAlso Len(NewSQLDatabase) = 0 Then
                    ' Both the Jet path and the SQL database name are empty, which happens when
                    ' the form set neither, for example when the user closed it without choosing.
                    TmpAdoNet.Dispose()
                    TmpAdoNet = Nothing
                    cSPI.cSPILog.InsertMsg("No Connect String returned from form.", True, True)
                    GoTo ExitOpenNewDB
                Else
                    Dim strMessage As String = ""
                    Dim CheckTables As DataTable
                    Dim ex As Exception
                    Try
                        ' The target is opened only to list its tables. Any row returned marks it
                        ' as not empty, and CopyToExistingDB stays False.
                        If (TmpAdoNet.IsJet) Then
                            TmpAdoNet.SaveConnectionInfo(NewDataSource, "", "")
                            TmpAdoNet.OpenDatabase("", False, True)
                            ' The "TABLE" restriction in the fourth position limits the Jet
                            ' listing to ordinary tables.
                            CheckTables = TmpAdoNet.OleDBConnection.GetSchema("Tables", New String() {Nothing, Nothing, Nothing, "TABLE"})
                            ' Any user table returned counts as not empty.
                            If (CheckTables.Rows.Count > 0) Then
                                strMessage = "Unable to use the target database because it is not empty. "
                            Else
                                'jet db is ok.
                                CopyToExistingDB = True
                            End If
                        Else
                            '2010-04-06 Change so can copy to SQL database that exists but is empty. allows clustered indexes
                            TmpAdoNet.SaveConnectionInfo("", NewSQLServer, NewSQLDatabase)
                            TmpAdoNet.OpenDatabase("", False, True)
                            ' No restrictions are passed on the SQL Server side, so any row at all
                            ' in the Tables schema rejects the target.
                            CheckTables = TmpAdoNet.SQLDBConnection.GetSchema("Tables")
                            If (CheckTables.Rows.Count > 0) Then
                                strMessage = "Unable to use the target database because it is not empty. "
                            Else
                                'SQL db is ok.
                                CopyToExistingDB = True
                            End If
                        End If
                    Catch ex
                        ' A failure to open or query the target is logged, and its message is
                        ' added to the text shown to the user, and the upgrade is then refused
                        ' below.
                        cSPI.cSPILog.InsertMsg("Unable to use existing database", True, True)
                        strMessage = "Unable to open your target database. " & SPICommonLib.SPIException.SPI_ExceptionMessage(ex)
                    Finally
                        TmpAdoNet.Dispose()
                        TmpAdoNet = Nothing
                    End Try
                    ' CopyToExistingDB is still False when the target had tables or could not be
                    ' opened. strMessage then holds the matching reason.
                    If (Not CopyToExistingDB) Then
                        cSPI.SPIMsgBox(strMessage, MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
                        GoTo ExitOpenNewDB
                    End If
                End If
            Else
                ' The user declined to supply a database. The warning text depends on NewDBFormat,
                ' which is not set on this path, so it must already hold "Jet" or another value;
                ' any value other than "Jet" gets the SQL Server text.
                If (NewDBFormat = "Jet") Then
                    UpgradeTodo = cSPI.SPIMsgBox("The upgrade will create a new Jet database, copying values from your current database. " & _
                                                "If the upgrade is successful your original database will be renamed to have a '.bak' extension. " & _
                                                "Since the entire database will be copied you must have sufficient disk space and the process may take 2 to over 30 minutes, depending on your database size. " & _
                                                String.Format("You will not be able to use the upgraded database with older versions of {0}. ", cSPI.ProductName) & vbCrLf & vbCrLf & _
                                                "Would you like to proceed with the upgrade? ", _
                                                MsgBoxStyle.YesNo, "", MsgBoxResult.Cancel)
                    If (UpgradeTodo = MsgBoxResult.No) Then GoTo ExitOpenNewDB
                Else
                    UpgradeTodo = cSPI.SPIMsgBox("The upgrade will create a new SQL Server database, copying values from your current database. " & _
                                                "Your original database will be backed up to have a '.bak' extension. " & _
                                                "Since the entire database will be copied you must have sufficient disk space and the process may take 2 to over 30 minutes, depending on your database size. " & _
                                                String.Format("You will not be able to use the upgraded database with older versions of {0}. ", cSPI.ProductName) & vbCrLf & vbCrLf & _
                                                "Would you like to proceed with the upgrade? ", _
                                                MsgBoxStyle.YesNo, "", MsgBoxResult.Cancel)
                    If (UpgradeTodo = MsgBoxResult.No) Then GoTo ExitOpenNewDB
                End If
            End If
        Else
            ' When no new database is being created, the copy always goes to the existing target.
            ' The prompt text comes from the SPI_Msg catalogue with the product name filled in.
            CopyToExistingDB = True
            UpgradeTodo = cSPI.SPIMsgBox( _
            String.Format(SPI_Msg(3254), cSPI.ProductName) & SPI_Msg(960) & _
            String.Format(SPI_Msg(3622), cSPI.ProductName) & vbCrLf & vbCrLf & SPI_Msg(959), _
            MsgBoxStyle.YesNo, "", MsgBoxResult.Cancel)
        End If
        ' Any answer other than No, including the MsgBoxResult.Cancel default, counts as consent.
        If (UpgradeTodo <> MsgBoxResult.No) Then bOK = True
        ' Clears the welcome form's message and pumps pending window messages so the screen
        ' repaints before the caller goes on.
        WelcomeForm.SetMessage("")
        System.Windows.Forms.Application.DoEvents()
ExitOpenNewDB:
        ' The single exit point, so the handle pushed at entry is popped on every GoTo path as
        ' well as on normal completion.
        cSPI.SPI_RoutinePop(handle)
        Return bOK
    End Function

    ''' <summary>
    ''' Exposes the error description currently held by cSPI rather than a copy kept by this class.
    ''' </summary>
    Public ReadOnly Property LastErrorMessage() As String
        Get
            Return cSPI.SPIErr_Description
        End Get
    End Property

    ''' <summary>
    ''' Each relationship is built in three calls: CreateRelationshipStart with the table,
    ''' relationship name, a SetNull rule, the related table, a primary-key type and a Cascade rule;
    ''' then CreateRelationshipColumn to map a column to its related column; then
    ''' CreateRelationshipFinish. The related tables RelationRoots and Schedules must already exist
    ''' in the catalogue.
    ''' </summary>
    Private Sub SPI_CreateDBRelationships(ByVal clsADOX As SPIAdoXUtility)
        Dim handle As Integer
        Try
            handle = cSPI.SPI_RoutinePush("SPISyncUtil.SPI_CreateDBRelationships", -2)

            ' Shows the table now being processed on the welcome form before its relationships are
            ' created.
            SPI_CreateDBStatus(SPI_Msg(2137) & "JobDefinitions")
            clsADOX.CreateRelationshipStart("JobDefinitions", "{58229F12-ACF9-11D3-9BE8-0050DA6BFA5E}", _
                                                          ADOX.RuleEnum.adRISetNull, _
                                                          "RelationRoots", _
                                                          ADOX.KeyTypeEnum.adKeyPrimary, _
                                                          ADOX.RuleEnum.adRICascade)
            clsADOX.CreateRelationshipColumn("RelationId", "RelationId")
            clsADOX.CreateRelationshipFinish()
            ' JobDefinitions gets a second relationship, this one to Schedules, so one table can
            ' refer to both RelationRoots and Schedules.
            clsADOX.CreateRelationshipStart("JobDefinitions", "{58229F16-ACF9-11D3-9BE8-0050DA6BFA5E}", _
                                                          ADOX.RuleEnum.adRISetNull, _
                                                          "Schedules", _
                                                          ADOX.KeyTypeEnum.adKeyPrimary, _
                                                          ADOX.RuleEnum.adRICascade)
            clsADOX.CreateRelationshipColumn("ScheduleId", "ScheduleId")
            clsADOX.CreateRelationshipFinish()

            SPI_CreateDBStatus(SPI_Msg(2137) & "MonitorIntervals")
            clsADOX.CreateRelationshipStart("MonitorIntervals", "{58229F17-ACF9-11D3-9BE8-0050DA6BFA5E}", _
                                                          ADOX.RuleEnum.adRISetNull, _
                                                          "Schedules", _
                                                          ADOX.KeyTypeEnum.adKeyPrimary, _
                                                          ADOX.RuleEnum.adRICascade)
            clsADOX.CreateRelationshipColumn("ScheduleId", "ScheduleId")
            clsADOX.CreateRelationshipFinish()

            SPI_CreateDBStatus(SPI_Msg(2137) & "RelationRulePaths")
            clsADOX.CreateRelationshipStart("RelationRulePaths", "{58229F13-ACF9-11D3-9BE8-0050DA6BFA5E}", _
                                                          ADOX.RuleEnum.adRISetNull, _
                                                          "RelationRoots", _
                                                          ADOX.KeyTypeEnum.adKeyPrimary, _
                                                          ADOX.RuleEnum.adRICascade)
            clsADOX.CreateRelationshipColumn("RelationId", "RelationId")
            clsADOX.CreateRelationshipFinish()

            SPI_CreateDBStatus(SPI_Msg(2137) & "RelationRules")
            clsADOX.CreateRelationshipStart("RelationRules", "{58229F14-ACF9-11D3-9BE8-0050DA6BFA5E}", _
                                                          ADOX.RuleEnum.adRISetNull, _
                                                          "RelationRoots", _
                                                          ADOX.KeyTypeEnum.adKeyPrimary, _
                                                          ADOX.RuleEnum.adRICascade)
            clsADOX.CreateRelationshipColumn("RelationId", "RelationId")
            clsADOX.CreateRelationshipFinish()

            SPI_CreateDBStatus(SPI_Msg(2137) & "RootPaths")
            clsADOX.CreateRelationshipStart("RootPaths", "{58229F15-ACF9-11D3-9BE8-0050DA6BFA5E}", _
                                                          ADOX.RuleEnum.adRISetNull, _
                                                          "RelationRoots", _
                                                          ADOX.KeyTypeEnum.adKeyPrimary, _
                                                          ADOX.RuleEnum.adRICascade)
            clsADOX.CreateRelationshipColumn("RelationId", "RelationId")
            clsADOX.CreateRelationshipFinish()

        Catch ex As Exception
            ' Errors are attached for reporting and rethrown, so a failed relationship stops
            ' schema creation in the caller. The Finally block still pops the routine handle.
            SPIMsgManager.SPI_AssertErrAttach(ex, "", "")
            Throw
        Finally
            cSPI.SPI_RoutinePop(handle)
        End Try
    End Sub

    ''' <summary>
    ''' Creates each stored procedure in the ADOX catalogue from a SQL constant. The parameter-name
    ''' and parameter-type arrays pair up by position, so both must have the same length; for
    ''' example, JobLogSummary pairs four names with Integer, Integer, Date and Date.
    ''' </summary>
    Private Sub SPI_CreateDBQueries(ByVal clsADOX As SPIAdoXUtility)
        Dim Catalog As ADOX.Catalog
        Dim TextSize As String
        Dim handle As Integer

        Try
            handle = cSPI.SPI_RoutinePush("SPISyncUtil.SPI_CreateDBQueries", -2)
            Catalog = clsADOX.DBCatalog
            ' The NText length is read from cAdoNet.MaxTextLengthNum(False).
            TextSize = "NText(" & cAdoNet.MaxTextLengthNum(False) & ")"

            'Create Stored procedures
            CreateStoredProcedure(Catalog, "DelJobLogByExecId", SQL_OPER_DELETE, _
                              New String() {"paramExecId"}, New String() {"Long"})

            CreateStoredProcedure(Catalog, "DelObsoleteJobStatistics", SQL_OPER_DELETEOLDSTATS, _
                                  New String() {"paramDate"}, New String() {"Date"})

            CreateStoredProcedure(Catalog, "DelJobLog", SQL_OPER_DELETEJOBLOGBY, _
                              New String() {"paramDate", "paramEventSeverity"}, New String() {"Date", "Integer"})

            CreateStoredProcedure(Catalog, "DelJobLogAndUnsched", SQL_OPER_DELETEJOBLOGBY_INCLUDEUNSCHED, _
                              New String() {"paramDate", "paramEventSeverity"}, New String() {"Date", "Integer"})

            CreateStoredProcedure(Catalog, "DelJobLogForFilter", SQL_OPER_DELETEFILTERBY_EVENT, _
                              New String() {"paramExecId", "paramEventSeverity"}, New String() {"Long", "Integer"})

            ' SchedulesNext and AlertsRemoveMissing are created without parameter arrays.
            CreateStoredProcedure(Catalog, "SchedulesNext", SQL_OPER_SELECTNEXT)

            CreateStoredProcedure(Catalog, "JobLogSummary", SQL_OPER_SELECT_JOBLOGSUMMARY, _
                                  New String() {"JobScheduleFilter", "JobRelationFilter", "JobStartDateFilter", "JobEndDateFilter"}, _
                                  New String() {"Integer", "Integer", "Date", "Date"})

            CreateStoredProcedure(Catalog, "DelJobLogStartLines", SQL_OPER_DELETEJOBLOGSTARTLINES, _
                                  New String() {"paramDate"}, New String() {"Date"})

            CreateStoredProcedure(Catalog, "AlertsRemoveMissing", SQL_OPER_DELETEMISSINGALERTS)
        Catch ex As Exception
            SPIMsgManager.SPI_AssertErrAttach(ex, "", "")
            Throw
        Finally
            ' Drops this routine's reference to the catalogue on both success and failure. The
            ' catalogue is still owned by clsADOX.
            Catalog = Nothing
            cSPI.SPI_RoutinePop(handle)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the status only when the welcome form exists. DoEvents runs either way, so the window
    ''' can repaint during long, synchronous schema work.
    ''' </summary>
    Private Sub SPI_CreateDBStatus(ByRef StatusMsg As String)
        If (WelcomeForm IsNot Nothing) Then
            WelcomeForm.WelcomeMsg.Text = StatusMsg
        End If
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Doubles each single quote so the text can be placed inside a quoted SQL literal; for
    ''' example, it's becomes it''s.
    ''' </summary>
    Private Function DblQuotes(ByRef SQLString As String) As String
        Return Replace(SQLString, "'", "''")
    End Function
End Class
