Imports System.ComponentModel
Imports System.Windows.Forms

Partial Class FSPIDesktop
	Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponentPart5()
        Dim resources = New System.ComponentModel.ComponentResourceManager(GetType(FSPIDesktop))
        
        Me.SqlUpdateCommand9.Parameters.AddRange(New System.Data.SqlClient.SqlParameter() {New System.Data.SqlClient.SqlParameter("@ArchiveRuleId", System.Data.SqlDbType.Int, 4, "ArchiveRuleId"), New System.Data.SqlClient.SqlParameter("@DateHigh", System.Data.SqlDbType.DateTime, 8, "DateHigh"), New System.Data.SqlClient.SqlParameter("@DateLow", System.Data.SqlDbType.DateTime, 8, "DateLow"), New System.Data.SqlClient.SqlParameter("@DateRelative", System.Data.SqlDbType.Bit, 1, "DateRelative"), New System.Data.SqlClient.SqlParameter("@DeleteFileSize", System.Data.SqlDbType.Money, 8, "DeleteFileSize"), New System.Data.SqlClient.SqlParameter("@DoSubs", System.Data.SqlDbType.Bit, 1, "DoSubs"), New System.Data.SqlClient.SqlParameter("@ExcludeAttr", System.Data.SqlDbType.Int, 4, "ExcludeAttr"), New System.Data.SqlClient.SqlParameter("@FileMask", System.Data.SqlDbType.NText, 1073741823, "FileMask"), New System.Data.SqlClient.SqlParameter("@FilterFileSize", System.Data.SqlDbType.Money, 8, "FilterFileSize"), New System.Data.SqlClient.SqlParameter("@Flags", System.Data.SqlDbType.Int, 4, "Flags"), New System.Data.SqlClient.SqlParameter("@ForceAttrOff", System.Data.SqlDbType.Int, 4, "ForceAttrOff"), New System.Data.SqlClient.SqlParameter("@ForceAttrOn", System.Data.SqlDbType.Int, 4, "ForceAttrOn"), New System.Data.SqlClient.SqlParameter("@IncludeAttr", System.Data.SqlDbType.Int, 4, "IncludeAttr"), New System.Data.SqlClient.SqlParameter("@LastAlterDate", System.Data.SqlDbType.DateTime, 8, "LastAlterDate"), New System.Data.SqlClient.SqlParameter("@LastAlterUser", System.Data.SqlDbType.NVarChar, 254, "LastAlterUser"), New System.Data.SqlClient.SqlParameter("@Method", System.Data.SqlDbType.SmallInt, 2, "Method"), New System.Data.SqlClient.SqlParameter("@RestoreDate", System.Data.SqlDbType.DateTime, 8, "RestoreDate"), New System.Data.SqlClient.SqlParameter("@RetryBusyCount", System.Data.SqlDbType.SmallInt, 2, "RetryBusyCount"), New System.Data.SqlClient.SqlParameter("@RetryBusyWait", System.Data.SqlDbType.Float, 8, "RetryBusyWait"), New System.Data.SqlClient.SqlParameter("@SaveHistory", System.Data.SqlDbType.Bit, 1, "SaveHistory"), New System.Data.SqlClient.SqlParameter("@SubDir", System.Data.SqlDbType.NText, 1073741823, "SubDir"), New System.Data.SqlClient.SqlParameter("@RuleNumber", System.Data.SqlDbType.SmallInt, 2, "RuleNumber"), New System.Data.SqlClient.SqlParameter("@RelationId", System.Data.SqlDbType.Int, 4, "RelationId"), New System.Data.SqlClient.SqlParameter("@Flags2", System.Data.SqlDbType.Int, 4, "Flags2"), New System.Data.SqlClient.SqlParameter("@MigratedUserPassword", System.Data.SqlDbType.NVarChar, 255, "MigratedUserPassword"), New System.Data.SqlClient.SqlParameter("@NewUserName", System.Data.SqlDbType.NVarChar, 255, "NewUserName"), New System.Data.SqlClient.SqlParameter("@NewGroupName", System.Data.SqlDbType.NVarChar, 255, "NewGroupName"), New System.Data.SqlClient.SqlParameter("@NewShareName", System.Data.SqlDbType.NVarChar, 255, "NewShareName"), New System.Data.SqlClient.SqlParameter("@Original_RelationId", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "RelationId", System.Data.DataRowVersion.Original, Nothing), New System.Data.SqlClient.SqlParameter("@Original_RuleNumber", System.Data.SqlDbType.SmallInt, 2, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "RuleNumber", System.Data.DataRowVersion.Original, Nothing), New System.Data.SqlClient.SqlParameter("@Original_ArchiveRuleId", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "ArchiveRuleId", System.Data.DataRowVersion.Original, Nothing), New System.Data.SqlClient.SqlParameter("@Original_DateHigh", System.Data.SqlDbType.DateTime, 8, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "DateHigh", System.Data.DataRowVersion.Original, Nothing), New System.Data.SqlClient.SqlParameter("@Original_DateLow", System.Data.SqlDbType.DateTime, 8, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "DateLow", System.Data.DataRowVersion.Original, Nothing), New System.Data.SqlClient.SqlParameter("@Original_DateRelative", System.Data.SqlDbType.Bit, 1, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "DateRelative", System.Data.DataRowVersion.Original, Nothing), New System.Data.SqlClient.SqlParameter("@Original_DeleteFileSize", System.Data.SqlDbType.Money, 8, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "DeleteFileSize", System.Data.DataRowVersion.Original, Nothing), New System.Data.SqlClient.SqlParameter("@Original_DoSubs", System.Data.SqlDbType.Bit, 1, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "DoSubs", System.Data.DataRowVersion.Original, Nothing), New System.Data.SqlClient.SqlParameter("@Original_ExcludeAttr", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "ExcludeAttr", System.Data.DataRowVersion.Original, Nothing), New System.Data.SqlClient.SqlParameter("@Original_FilterFileSize", System.Data.SqlDbType.Money, 8, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "FilterFileSize", System.Data.DataRowVersion.Original, Nothing), New System.Data.SqlClient.SqlParameter("@Original_Flags", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "Flags", System.Data.DataRowVersion.Original, Nothing), New System.Data.SqlClient.SqlParameter("@Original_ForceAttrOff", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "ForceAttrOff", System.Data.DataRowVersion.Original, Nothing), New System.Data.SqlClient.SqlParameter("@Original_ForceAttrOn", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "ForceAttrOn", System.Data.DataRowVersion.Original, Nothing), New System.Data.SqlClient.SqlParameter("@Original_IncludeAttr", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "IncludeAttr", System.Data.DataRowVersion.Original, Nothing), New System.Data.SqlClient.SqlParameter("@Original_Method", System.Data.SqlDbType.SmallInt, 2, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "Method", System.Data.DataRowVersion.Original, Nothing), New System.Data.SqlClient.SqlParameter("@Original_RestoreDate", System.Data.SqlDbType.DateTime, 8, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "RestoreDate", System.Data.DataRowVersion.Original, Nothing), New System.Data.SqlClient.SqlParameter("@Original_RetryBusyCount", System.Data.SqlDbType.SmallInt, 2, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "RetryBusyCount", System.Data.DataRowVersion.Original, Nothing), New System.Data.SqlClient.SqlParameter("@Original_RetryBusyWait", System.Data.SqlDbType.Float, 8, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "RetryBusyWait", System.Data.DataRowVersion.Original, Nothing), New System.Data.SqlClient.SqlParameter("@Original_SaveHistory", System.Data.SqlDbType.Bit, 1, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "SaveHistory", System.Data.DataRowVersion.Original, Nothing), New System.Data.SqlClient.SqlParameter("@Original_Flags2", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "Flags2", System.Data.DataRowVersion.Original, Nothing), New System.Data.SqlClient.SqlParameter("@Original_MigratedUserPassword", System.Data.SqlDbType.NVarChar, 255, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "MigratedUserPassword", System.Data.DataRowVersion.Original, Nothing), New System.Data.SqlClient.SqlParameter("@Original_NewUserName", System.Data.SqlDbType.NVarChar, 255, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "NewUserName", System.Data.DataRowVersion.Original, Nothing), New System.Data.SqlClient.SqlParameter("@Original_NewGroupName", System.Data.SqlDbType.NVarChar, 255, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "NewGroupName", System.Data.DataRowVersion.Original, Nothing), New System.Data.SqlClient.SqlParameter("@Original_NewShareName", System.Data.SqlDbType.NVarChar, 255, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "NewShareName", System.Data.DataRowVersion.Original, Nothing)})
        Me.FdaSQLRelationRulePaths.DeleteCommand = Me.SqlDeleteCommand10
        Me.FdaSQLRelationRulePaths.InsertCommand = Me.SqlInsertCommand10
        Me.FdaSQLRelationRulePaths.SelectCommand = Me.SqlSelectCommand10
        Me.FdaSQLRelationRulePaths.TableMappings.AddRange(New System.Data.Common.DataTableMapping() {New System.Data.Common.DataTableMapping("Table", "RelationRulePaths", New System.Data.Common.DataColumnMapping() {New System.Data.Common.DataColumnMapping("Action", "Action"), New System.Data.Common.DataColumnMapping("Flags", "Flags"), New System.Data.Common.DataColumnMapping("LastAlterDate", "LastAlterDate"), New System.Data.Common.DataColumnMapping("LastAlterUser", "LastAlterUser"), New System.Data.Common.DataColumnMapping("RelationId", "RelationId"), New System.Data.Common.DataColumnMapping("RootNumber", "RootNumber"), New System.Data.Common.DataColumnMapping("RuleNumber", "RuleNumber")})})
        Me.FdaSQLRelationRulePaths.UpdateCommand = Me.SqlUpdateCommand10
        '
        'SqlDeleteCommand10
        '
        Me.SqlDeleteCommand10.CommandText = "DELETE FROM RelationRulePaths WHERE (RelationId = @Original_RelationId) AND (Roo" & _
            "tNumber = @Original_RootNumber) AND (RuleNumber = @Original_RuleNumber)"
        Me.SqlDeleteCommand10.Connection = Me.SqlConnection
        Me.SqlDeleteCommand10.Parameters.AddRange(New System.Data.SqlClient.SqlParameter() {New System.Data.SqlClient.SqlParameter("@Original_RelationId", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "RelationId", System.Data.DataRowVersion.Original, Nothing), New System.Data.SqlClient.SqlParameter("@Original_RootNumber", System.Data.SqlDbType.SmallInt, 2, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "RootNumber", System.Data.DataRowVersion.Original, Nothing), New System.Data.SqlClient.SqlParameter("@Original_RuleNumber", System.Data.SqlDbType.SmallInt, 2, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "RuleNumber", System.Data.DataRowVersion.Original, Nothing)})
        '
        'SqlInsertCommand10
        '
        Me.SqlInsertCommand10.CommandText = resources.GetString("SqlInsertCommand10.CommandText")
        Me.SqlInsertCommand10.Connection = Me.SqlConnection
        Me.SqlInsertCommand10.Parameters.AddRange(New System.Data.SqlClient.SqlParameter() {New System.Data.SqlClient.SqlParameter("@Action", System.Data.SqlDbType.TinyInt, 1, "Action"), New System.Data.SqlClient.SqlParameter("@Flags", System.Data.SqlDbType.Int, 4, "Flags"), New System.Data.SqlClient.SqlParameter("@LastAlterDate", System.Data.SqlDbType.DateTime, 8, "LastAlterDate"), New System.Data.SqlClient.SqlParameter("@LastAlterUser", System.Data.SqlDbType.NVarChar, 255, "LastAlterUser"), New System.Data.SqlClient.SqlParameter("@RelationId", System.Data.SqlDbType.Int, 4, "RelationId"), New System.Data.SqlClient.SqlParameter("@RootNumber", System.Data.SqlDbType.SmallInt, 2, "RootNumber"), New System.Data.SqlClient.SqlParameter("@RuleNumber", System.Data.SqlDbType.SmallInt, 2, "RuleNumber")})
        '
        'SqlSelectCommand10
        '
        Me.SqlSelectCommand10.CommandText = "SELECT Action, Flags, LastAlterDate, LastAlterUser, RelationId, RootNumber, Rule" & _
            "Number FROM RelationRulePaths"
        Me.SqlSelectCommand10.Connection = Me.SqlConnection
        '
        'SqlUpdateCommand10
        '
        Me.SqlUpdateCommand10.CommandText = resources.GetString("SqlUpdateCommand10.CommandText")
        Me.SqlUpdateCommand10.Connection = Me.SqlConnection
        Me.SqlUpdateCommand10.Parameters.AddRange(New System.Data.SqlClient.SqlParameter() {New System.Data.SqlClient.SqlParameter("@Action", System.Data.SqlDbType.TinyInt, 1, "Action"), New System.Data.SqlClient.SqlParameter("@Flags", System.Data.SqlDbType.Int, 4, "Flags"), New System.Data.SqlClient.SqlParameter("@LastAlterDate", System.Data.SqlDbType.DateTime, 8, "LastAlterDate"), New System.Data.SqlClient.SqlParameter("@LastAlterUser", System.Data.SqlDbType.NVarChar, 255, "LastAlterUser"), New System.Data.SqlClient.SqlParameter("@RootNumber", System.Data.SqlDbType.SmallInt, 2, "RootNumber"), New System.Data.SqlClient.SqlParameter("@RuleNumber", System.Data.SqlDbType.SmallInt, 2, "RuleNumber"), New System.Data.SqlClient.SqlParameter("@RelationId", System.Data.SqlDbType.Int, 4, "RelationId"), New System.Data.SqlClient.SqlParameter("@Original_RelationId", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "RelationId", System.Data.DataRowVersion.Original, Nothing), New System.Data.SqlClient.SqlParameter("@Original_RootNumber", System.Data.SqlDbType.SmallInt, 2, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "RootNumber", System.Data.DataRowVersion.Original, Nothing), New System.Data.SqlClient.SqlParameter("@Original_RuleNumber", System.Data.SqlDbType.SmallInt, 2, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "RuleNumber", System.Data.DataRowVersion.Original, Nothing), New System.Data.SqlClient.SqlParameter("@Original_Action", System.Data.SqlDbType.TinyInt, 1, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "Action", System.Data.DataRowVersion.Original, Nothing), New System.Data.SqlClient.SqlParameter("@Original_Flags", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "Flags", System.Data.DataRowVersion.Original, Nothing)})
        '
        'FdaSQLAgentLogons
        '
        Me.FdaSQLAgentLogons.DeleteCommand = Me.SqlDeleteCommand12
        Me.FdaSQLAgentLogons.InsertCommand = Me.SqlInsertCommand12
        Me.FdaSQLAgentLogons.SelectCommand = Me.SqlSelectCommand12
        Me.FdaSQLAgentLogons.TableMappings.AddRange(New System.Data.Common.DataTableMapping() {New System.Data.Common.DataTableMapping("Table", "AgentLogons", New System.Data.Common.DataColumnMapping() {New System.Data.Common.DataColumnMapping("AgentGUID", "AgentGUID"), New System.Data.Common.DataColumnMapping("AgentIPAddr", "AgentIPAddr"), New System.Data.Common.DataColumnMapping("AgentPgmID", "AgentPgmID"), New System.Data.Common.DataColumnMapping("AgentPort", "AgentPort"), New System.Data.Common.DataColumnMapping("Computer", "Computer"), New System.Data.Common.DataColumnMapping("ExecId", "ExecId"), New System.Data.Common.DataColumnMapping("Flags", "Flags"), New System.Data.Common.DataColumnMapping("Logoff", "Logoff"), New System.Data.Common.DataColumnMapping("Logon", "Logon")})})
        Me.FdaSQLAgentLogons.UpdateCommand = Me.SqlUpdateCommand2
        '
        'SqlDeleteCommand12
        '
        Me.SqlDeleteCommand12.CommandText = "DELETE FROM AgentLogons WHERE (AgentGUID = @Original_AgentGUID) AND (AgentPgmID " & _
            "= @Original_AgentPgmID) AND (Computer = @Original_Computer)"
        Me.SqlDeleteCommand12.Connection = Me.SqlConnection
        Me.SqlDeleteCommand12.Parameters.AddRange(New System.Data.SqlClient.SqlParameter() {New System.Data.SqlClient.SqlParameter("@Original_AgentGUID", System.Data.SqlDbType.NVarChar, 254, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "AgentGUID", System.Data.DataRowVersion.Original, Nothing), New System.Data.SqlClient.SqlParameter("@Original_AgentPgmID", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "AgentPgmID", System.Data.DataRowVersion.Original, Nothing), New System.Data.SqlClient.SqlParameter("@Original_Computer", System.Data.SqlDbType.NVarChar, 254, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "Computer", System.Data.DataRowVersion.Original, Nothing)})
        '
        'SqlInsertCommand12
        '
        Me.SqlInsertCommand12.CommandText = resources.GetString("SqlInsertCommand12.CommandText")
        Me.SqlInsertCommand12.Connection = Me.SqlConnection
        Me.SqlInsertCommand12.Parameters.AddRange(New System.Data.SqlClient.SqlParameter() {New System.Data.SqlClient.SqlParameter("@AgentGUID", System.Data.SqlDbType.NVarChar, 254, "AgentGUID"), New System.Data.SqlClient.SqlParameter("@AgentIPAddr", System.Data.SqlDbType.NVarChar, 50, "AgentIPAddr"), New System.Data.SqlClient.SqlParameter("@AgentPgmID", System.Data.SqlDbType.Int, 4, "AgentPgmID"), New System.Data.SqlClient.SqlParameter("@AgentPort", System.Data.SqlDbType.Int, 4, "AgentPort"), New System.Data.SqlClient.SqlParameter("@Computer", System.Data.SqlDbType.NVarChar, 254, "Computer"), New System.Data.SqlClient.SqlParameter("@ExecId", System.Data.SqlDbType.Int, 4, "ExecId"), New System.Data.SqlClient.SqlParameter("@Flags", System.Data.SqlDbType.Int, 4, "Flags"), New System.Data.SqlClient.SqlParameter("@Logoff", System.Data.SqlDbType.DateTime, 8, "Logoff"), New System.Data.SqlClient.SqlParameter("@Logon", System.Data.SqlDbType.DateTime, 8, "Logon")})
        '
        'SqlSelectCommand12
        '
        Me.SqlSelectCommand12.CommandText = "SELECT AgentGUID, AgentIPAddr, AgentPgmID, AgentPort, Computer, ExecId, Flags, L" & _
            "ogoff, Logon FROM AgentLogons"
        Me.SqlSelectCommand12.Connection = Me.SqlConnection
        '
        'SqlUpdateCommand2
        '
        Me.SqlUpdateCommand2.CommandText = resources.GetString("SqlUpdateCommand2.CommandText")
        Me.SqlUpdateCommand2.Connection = Me.SqlConnection
        Me.SqlUpdateCommand2.Parameters.AddRange(New System.Data.SqlClient.SqlParameter() {New System.Data.SqlClient.SqlParameter("@AgentGUID", System.Data.SqlDbType.NVarChar, 254, "AgentGUID"), New System.Data.SqlClient.SqlParameter("@AgentIPAddr", System.Data.SqlDbType.NVarChar, 50, "AgentIPAddr"), New System.Data.SqlClient.SqlParameter("@AgentPgmID", System.Data.SqlDbType.Int, 4, "AgentPgmID"), New System.Data.SqlClient.SqlParameter("@AgentPort", System.Data.SqlDbType.Int, 4, "AgentPort"), New System.Data.SqlClient.SqlParameter("@Computer", System.Data.SqlDbType.NVarChar, 254, "Computer"), New System.Data.SqlClient.SqlParameter("@ExecId", System.Data.SqlDbType.Int, 4, "ExecId"), New System.Data.SqlClient.SqlParameter("@Flags", System.Data.SqlDbType.Int, 4, "Flags"), New System.Data.SqlClient.SqlParameter("@Logoff", System.Data.SqlDbType.DateTime, 8, "Logoff"), New System.Data.SqlClient.SqlParameter("@Logon", System.Data.SqlDbType.DateTime, 8, "Logon"), New System.Data.SqlClient.SqlParameter("@Original_AgentGUID", System.Data.SqlDbType.NVarChar, 254, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "AgentGUID", System.Data.DataRowVersion.Original, Nothing), New System.Data.SqlClient.SqlParameter("@Original_AgentPgmID", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "AgentPgmID", System.Data.DataRowVersion.Original, Nothing), New System.Data.SqlClient.SqlParameter("@Original_Computer", System.Data.SqlDbType.NVarChar, 254, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "Computer", System.Data.DataRowVersion.Original, Nothing), New System.Data.SqlClient.SqlParameter("@Original_AgentIPAddr", System.Data.SqlDbType.NVarChar, 50, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "AgentIPAddr", System.Data.DataRowVersion.Original, Nothing), New System.Data.SqlClient.SqlParameter("@Original_AgentPort", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "AgentPort", System.Data.DataRowVersion.Original, Nothing), New System.Data.SqlClient.SqlParameter("@Original_ExecId", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "ExecId", System.Data.DataRowVersion.Original, Nothing), New System.Data.SqlClient.SqlParameter("@Original_Flags", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "Flags", System.Data.DataRowVersion.Original, Nothing), New System.Data.SqlClient.SqlParameter("@Original_Logoff", System.Data.SqlDbType.DateTime, 8, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "Logoff", System.Data.DataRowVersion.Original, Nothing), New System.Data.SqlClient.SqlParameter("@Original_Logon", System.Data.SqlDbType.DateTime, 8, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "Logon", System.Data.DataRowVersion.Original, Nothing)})
        '
        'FdaSQLAlertData
        '
        Me.FdaSQLAlertData.DeleteCommand = Me.SqlDeleteCommand13
        Me.FdaSQLAlertData.InsertCommand = Me.SqlInsertCommand13
        Me.FdaSQLAlertData.SelectCommand = Me.SqlSelectCommand13
        Me.FdaSQLAlertData.TableMappings.AddRange(New System.Data.Common.DataTableMapping() {New System.Data.Common.DataTableMapping("Table", "AlertData", New System.Data.Common.DataColumnMapping() {New System.Data.Common.DataColumnMapping("AlertAddress", "AlertAddress"), New System.Data.Common.DataColumnMapping("AlertName", "AlertName"), New System.Data.Common.DataColumnMapping("AlertProfile", "AlertProfile"), New System.Data.Common.DataColumnMapping("Flags", "Flags"), New System.Data.Common.DataColumnMapping("LastAlterDate", "LastAlterDate"), New System.Data.Common.DataColumnMapping("LastAlterUser", "LastAlterUser")})})
        Me.FdaSQLAlertData.UpdateCommand = Me.SqlUpdateCommand13
        '
        'SqlDeleteCommand13
        '
        Me.SqlDeleteCommand13.CommandText = "DELETE FROM AlertData WHERE (AlertName = @Original_AlertName)"
        Me.SqlDeleteCommand13.Connection = Me.SqlConnection
        Me.SqlDeleteCommand13.Parameters.AddRange(New System.Data.SqlClient.SqlParameter() {New System.Data.SqlClient.SqlParameter("@Original_AlertName", System.Data.SqlDbType.NVarChar, 254, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "AlertName", System.Data.DataRowVersion.Original, Nothing)})
        '
        'SqlInsertCommand13
        '
        Me.SqlInsertCommand13.CommandText = "INSERT INTO AlertData(AlertAddress, AlertName, AlertProfile, Flags, LastAlterDate" & _
            ", LastAlterUser) VALUES (@AlertAddress, @AlertName, @AlertProfile, @Flags, @Las" & _
            "tAlterDate, @LastAlterUser)"
        Me.SqlInsertCommand13.Connection = Me.SqlConnection
        Me.SqlInsertCommand13.Parameters.AddRange(New System.Data.SqlClient.SqlParameter() {New System.Data.SqlClient.SqlParameter("@AlertAddress", System.Data.SqlDbType.NVarChar, 254, "AlertAddress"), New System.Data.SqlClient.SqlParameter("@AlertName", System.Data.SqlDbType.NVarChar, 254, "AlertName"), New System.Data.SqlClient.SqlParameter("@AlertProfile", System.Data.SqlDbType.NVarChar, 254, "AlertProfile"), New System.Data.SqlClient.SqlParameter("@Flags", System.Data.SqlDbType.Int, 4, "Flags"), New System.Data.SqlClient.SqlParameter("@LastAlterDate", System.Data.SqlDbType.DateTime, 8, "LastAlterDate"), New System.Data.SqlClient.SqlParameter("@LastAlterUser", System.Data.SqlDbType.NVarChar, 255, "LastAlterUser")})
        '
        'SqlSelectCommand13
        '
        Me.SqlSelectCommand13.CommandText = "SELECT AlertAddress, AlertName, AlertProfile, Flags, LastAlterDate, LastAlterUse" & _
            "r FROM AlertData ORDER BY AlertName"
        Me.SqlSelectCommand13.Connection = Me.SqlConnection
        '
        'SqlUpdateCommand13
        '
        Me.SqlUpdateCommand13.CommandText = resources.GetString("SqlUpdateCommand13.CommandText")
        Me.SqlUpdateCommand13.Connection = Me.SqlConnection
        Me.SqlUpdateCommand13.Parameters.AddRange(New System.Data.SqlClient.SqlParameter() {New System.Data.SqlClient.SqlParameter("@AlertAddress", System.Data.SqlDbType.NVarChar, 254, "AlertAddress"), New System.Data.SqlClient.SqlParameter("@AlertName", System.Data.SqlDbType.NVarChar, 254, "AlertName"), New System.Data.SqlClient.SqlParameter("@AlertProfile", System.Data.SqlDbType.NVarChar, 254, "AlertProfile"), New System.Data.SqlClient.SqlParameter("@Flags", System.Data.SqlDbType.Int, 4, "Flags"), New System.Data.SqlClient.SqlParameter("@LastAlterDate", System.Data.SqlDbType.DateTime, 8, "LastAlterDate"), New System.Data.SqlClient.SqlParameter("@LastAlterUser", System.Data.SqlDbType.NVarChar, 255, "LastAlterUser"), New System.Data.SqlClient.SqlParameter("@Original_AlertName", System.Data.SqlDbType.NVarChar, 254, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "AlertName", System.Data.DataRowVersion.Original, Nothing), New System.Data.SqlClient.SqlParameter("@Original_AlertAddress", System.Data.SqlDbType.NVarChar, 254, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "AlertAddress", System.Data.DataRowVersion.Original, Nothing), New System.Data.SqlClient.SqlParameter("@Original_AlertProfile", System.Data.SqlDbType.NVarChar, 254, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "AlertProfile", System.Data.DataRowVersion.Original, Nothing), New System.Data.SqlClient.SqlParameter("@Original_Flags", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "Flags", System.Data.DataRowVersion.Original, Nothing)})
        '
        'FdaSQLArchiveRules
        '
        Me.FdaSQLArchiveRules.DeleteCommand = Me.SqlDeleteCommand14
        Me.FdaSQLArchiveRules.InsertCommand = Me.SqlInsertCommand14
        Me.FdaSQLArchiveRules.SelectCommand = Me.SqlSelectCommand14
        Me.FdaSQLArchiveRules.TableMappings.AddRange(New System.Data.Common.DataTableMapping() {New System.Data.Common.DataTableMapping("Table", "ArchiveRules", New System.Data.Common.DataColumnMapping() {New System.Data.Common.DataColumnMapping("ArchiveRetention", "ArchiveRetention"), New System.Data.Common.DataColumnMapping("ArchiveRuleId", "ArchiveRuleId"), New System.Data.Common.DataColumnMapping("ArchiveRuleName", "ArchiveRuleName"), New System.Data.Common.DataColumnMapping("Flags", "Flags"), New System.Data.Common.DataColumnMapping("IntervalEnd", "IntervalEnd"), New System.Data.Common.DataColumnMapping("LastAlterDate", "LastAlterDate"), New System.Data.Common.DataColumnMapping("LastAlterUser", "LastAlterUser"), New System.Data.Common.DataColumnMapping("MaxDailyVersions", "MaxDailyVersions"), New System.Data.Common.DataColumnMapping("MaxVersions", "MaxVersions")})})
        Me.FdaSQLArchiveRules.UpdateCommand = Me.SqlUpdateCommand14
        '
        'SqlDeleteCommand14
        '
        Me.SqlDeleteCommand14.CommandText = "DELETE FROM ArchiveRules WHERE (ArchiveRuleId = @Original_ArchiveRuleId) AND (Int" & _
            "ervalEnd = @Original_IntervalEnd)"
        Me.SqlDeleteCommand14.Connection = Me.SqlConnection
        Me.SqlDeleteCommand14.Parameters.AddRange(New System.Data.SqlClient.SqlParameter() {New System.Data.SqlClient.SqlParameter("@Original_ArchiveRuleId", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "ArchiveRuleId", System.Data.DataRowVersion.Original, Nothing), New System.Data.SqlClient.SqlParameter("@Original_IntervalEnd", System.Data.SqlDbType.Float, 8, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "IntervalEnd", System.Data.DataRowVersion.Original, Nothing)})
        '
        'SqlInsertCommand14
        '
        Me.SqlInsertCommand14.CommandText = resources.GetString("SqlInsertCommand14.CommandText")
        Me.SqlInsertCommand14.Connection = Me.SqlConnection
        Me.SqlInsertCommand14.Parameters.AddRange(New System.Data.SqlClient.SqlParameter() {New System.Data.SqlClient.SqlParameter("@ArchiveRetention", System.Data.SqlDbType.Float, 8, "ArchiveRetention"), New System.Data.SqlClient.SqlParameter("@ArchiveRuleId", System.Data.SqlDbType.Int, 4, "ArchiveRuleId"), New System.Data.SqlClient.SqlParameter("@ArchiveRuleName", System.Data.SqlDbType.NVarChar, 254, "ArchiveRuleName"), New System.Data.SqlClient.SqlParameter("@Flags", System.Data.SqlDbType.Int, 4, "Flags"), New System.Data.SqlClient.SqlParameter("@IntervalEnd", System.Data.SqlDbType.Float, 8, "IntervalEnd"), New System.Data.SqlClient.SqlParameter("@LastAlterDate", System.Data.SqlDbType.DateTime, 8, "LastAlterDate"), New System.Data.SqlClient.SqlParameter("@LastAlterUser", System.Data.SqlDbType.NVarChar, 254, "LastAlterUser"), New System.Data.SqlClient.SqlParameter("@MaxDailyVersions", System.Data.SqlDbType.Int, 4, "MaxDailyVersions"), New System.Data.SqlClient.SqlParameter("@MaxVersions", System.Data.SqlDbType.Int, 4, "MaxVersions")})
        '
        'SqlSelectCommand14
        '
        Me.SqlSelectCommand14.CommandText = "SELECT ArchiveRetention, ArchiveRuleId, ArchiveRuleName, Flags, IntervalEnd, Las" & _
            "tAlterDate, LastAlterUser, MaxDailyVersions, MaxVersions FROM ArchiveRules ORDE" & _
            "R BY ArchiveRuleName"
        Me.SqlSelectCommand14.Connection = Me.SqlConnection
        '
        'SqlUpdateCommand14
        '
        Me.SqlUpdateCommand14.CommandText = resources.GetString("SqlUpdateCommand14.CommandText")
        Me.SqlUpdateCommand14.Connection = Me.SqlConnection
        Me.SqlUpdateCommand14.Parameters.AddRange(New System.Data.SqlClient.SqlParameter() {New System.Data.SqlClient.SqlParameter("@ArchiveRetention", System.Data.SqlDbType.Float, 8, "ArchiveRetention"), New System.Data.SqlClient.SqlParameter("@ArchiveRuleId", System.Data.SqlDbType.Int, 4, "ArchiveRuleId"), New System.Data.SqlClient.SqlParameter("@ArchiveRuleName", System.Data.SqlDbType.NVarChar, 254, "ArchiveRuleName"), New System.Data.SqlClient.SqlParameter("@Flags", System.Data.SqlDbType.Int, 4, "Flags"), New System.Data.SqlClient.SqlParameter("@IntervalEnd", System.Data.SqlDbType.Float, 8, "IntervalEnd"), New System.Data.SqlClient.SqlParameter("@LastAlterDate", System.Data.SqlDbType.DateTime, 8, "LastAlterDate"), New System.Data.SqlClient.SqlParameter("@LastAlterUser", System.Data.SqlDbType.NVarChar, 254, "LastAlterUser"), New System.Data.SqlClient.SqlParameter("@MaxDailyVersions", System.Data.SqlDbType.Int, 4, "MaxDailyVersions"), New System.Data.SqlClient.SqlParameter("@MaxVersions", System.Data.SqlDbType.Int, 4, "MaxVersions"), New System.Data.SqlClient.SqlParameter("@Original_ArchiveRuleId", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "ArchiveRuleId", System.Data.DataRowVersion.Original, Nothing), New System.Data.SqlClient.SqlParameter("@Original_IntervalEnd", System.Data.SqlDbType.Float, 8, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "IntervalEnd", System.Data.DataRowVersion.Original, Nothing), New System.Data.SqlClient.SqlParameter("@Original_ArchiveRetention", System.Data.SqlDbType.Float, 8, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "ArchiveRetention", System.Data.DataRowVersion.Original, Nothing), New System.Data.SqlClient.SqlParameter("@Original_ArchiveRuleName", System.Data.SqlDbType.NVarChar, 254, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "ArchiveRuleName", System.Data.DataRowVersion.Original, Nothing), New System.Data.SqlClient.SqlParameter("@Original_Flags", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "Flags", System.Data.DataRowVersion.Original, Nothing), New System.Data.SqlClient.SqlParameter("@Original_MaxDailyVersions", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "MaxDailyVersions", System.Data.DataRowVersion.Original, Nothing), New System.Data.SqlClient.SqlParameter("@Original_MaxVersions", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "MaxVersions", System.Data.DataRowVersion.Original, Nothing)})
        '
        'OleDbConnection1
        '
        If Me.OleDbConnection1 IsNot Nothing Then Me.OleDbConnection1.ConnectionString = resources.GetString("OleDbConnection1.ConnectionString")
        '
        'SqlSelectCommand16
        '
        Me.SqlSelectCommand16.CommandText = "SELECT     SPI_Control.*" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "FROM         SPI_Control"
        Me.SqlSelectCommand16.Connection = Me.SqlConnection
        '
        'SqlInsertCommand16
        '
        Me.SqlInsertCommand16.CommandText = resources.GetString("SqlInsertCommand16.CommandText")
        Me.SqlInsertCommand16.Connection = Me.SqlConnection
        Me.SqlInsertCommand16.Parameters.AddRange(New System.Data.SqlClient.SqlParameter() {New System.Data.SqlClient.SqlParameter("@CurrencyValue", System.Data.SqlDbType.Money, 0, "CurrencyValue"), New System.Data.SqlClient.SqlParameter("@DateValue", System.Data.SqlDbType.DateTime, 0, "DateValue"), New System.Data.SqlClient.SqlParameter("@FloatValue", System.Data.SqlDbType.Float, 0, "FloatValue"), New System.Data.SqlClient.SqlParameter("@IntegerValue", System.Data.SqlDbType.Int, 0, "IntegerValue"), New System.Data.SqlClient.SqlParameter("@ItemDescription", System.Data.SqlDbType.NVarChar, 0, "ItemDescription"), New System.Data.SqlClient.SqlParameter("@ItemName", System.Data.SqlDbType.NVarChar, 0, "ItemName"), New System.Data.SqlClient.SqlParameter("@LastAltered", System.Data.SqlDbType.DateTime, 0, "LastAltered"), New System.Data.SqlClient.SqlParameter("@LastUser", System.Data.SqlDbType.NVarChar, 0, "LastUser"), New System.Data.SqlClient.SqlParameter("@StringValue", System.Data.SqlDbType.NVarChar, 0, "StringValue")})
        '
        'SqlUpdateCommand16
        '
        Me.SqlUpdateCommand16.CommandText = resources.GetString("SqlUpdateCommand16.CommandText")
        Me.SqlUpdateCommand16.Connection = Me.SqlConnection
        Me.SqlUpdateCommand16.Parameters.AddRange(New System.Data.SqlClient.SqlParameter() {New System.Data.SqlClient.SqlParameter("@CurrencyValue", System.Data.SqlDbType.Money, 8, "CurrencyValue"), New System.Data.SqlClient.SqlParameter("@DateValue", System.Data.SqlDbType.DateTime, 8, "DateValue"), New System.Data.SqlClient.SqlParameter("@FloatValue", System.Data.SqlDbType.Float, 8, "FloatValue"), New System.Data.SqlClient.SqlParameter("@IntegerValue", System.Data.SqlDbType.Int, 4, "IntegerValue"), New System.Data.SqlClient.SqlParameter("@ItemDescription", System.Data.SqlDbType.NVarChar, 255, "ItemDescription"), New System.Data.SqlClient.SqlParameter("@ItemName", System.Data.SqlDbType.NVarChar, 254, "ItemName"), New System.Data.SqlClient.SqlParameter("@LastAltered", System.Data.SqlDbType.DateTime, 8, "LastAltered"), New System.Data.SqlClient.SqlParameter("@LastUser", System.Data.SqlDbType.NVarChar, 254, "LastUser"), New System.Data.SqlClient.SqlParameter("@StringValue", System.Data.SqlDbType.NVarChar, 255, "StringValue"), New System.Data.SqlClient.SqlParameter("@Original_ItemName", System.Data.SqlDbType.NVarChar, 254, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "ItemName", System.Data.DataRowVersion.Original, Nothing)})
        '
        'SqlDeleteCommand16
        '
        Me.SqlDeleteCommand16.CommandText = "DELETE FROM SPI_Control" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "WHERE     (ItemName = @Original_ItemName)"
        Me.SqlDeleteCommand16.Connection = Me.SqlConnection
        Me.SqlDeleteCommand16.Parameters.AddRange(New System.Data.SqlClient.SqlParameter() {New System.Data.SqlClient.SqlParameter("@Original_ItemName", System.Data.SqlDbType.NVarChar, 254, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "ItemName", System.Data.DataRowVersion.Original, Nothing)})
        '
        'FdaSQLSPI_Control
        '
        Me.FdaSQLSPI_Control.DeleteCommand = Me.SqlDeleteCommand16
        Me.FdaSQLSPI_Control.InsertCommand = Me.SqlInsertCommand16
        Me.FdaSQLSPI_Control.SelectCommand = Me.SqlSelectCommand16
        Me.FdaSQLSPI_Control.TableMappings.AddRange(New System.Data.Common.DataTableMapping() {New System.Data.Common.DataTableMapping("Table", "SPI_Control", New System.Data.Common.DataColumnMapping() {New System.Data.Common.DataColumnMapping("CurrencyValue", "CurrencyValue"), New System.Data.Common.DataColumnMapping("DateValue", "DateValue"), New System.Data.Common.DataColumnMapping("FloatValue", "FloatValue"), New System.Data.Common.DataColumnMapping("IntegerValue", "IntegerValue"), New System.Data.Common.DataColumnMapping("ItemDescription", "ItemDescription"), New System.Data.Common.DataColumnMapping("ItemName", "ItemName"), New System.Data.Common.DataColumnMapping("LastAltered", "LastAltered"), New System.Data.Common.DataColumnMapping("LastUser", "LastUser"), New System.Data.Common.DataColumnMapping("StringValue", "StringValue")})})
        Me.FdaSQLSPI_Control.UpdateCommand = Me.SqlUpdateCommand16
        '
        'FdaSQLPriorityDefinitions
        '
        Me.FdaSQLPriorityDefinitions.DeleteCommand = Me.SqlCommand1
        Me.FdaSQLPriorityDefinitions.InsertCommand = Me.SqlCommand2
        Me.FdaSQLPriorityDefinitions.SelectCommand = Me.SqlCommand3
        Me.FdaSQLPriorityDefinitions.TableMappings.AddRange(New System.Data.Common.DataTableMapping() {New System.Data.Common.DataTableMapping("Table", "PriorityDefinitions", New System.Data.Common.DataColumnMapping() {New System.Data.Common.DataColumnMapping("DelayVariation", "DelayVariation"), New System.Data.Common.DataColumnMapping("EventDelay", "EventDelay"), New System.Data.Common.DataColumnMapping("Flags", "Flags"), New System.Data.Common.DataColumnMapping("LastAlterDate", "LastAlterDate"), New System.Data.Common.DataColumnMapping("LastAlterUser", "LastAlterUser"), New System.Data.Common.DataColumnMapping("Latency", "Latency"), New System.Data.Common.DataColumnMapping("MaxNetLoad", "MaxNetLoad"), New System.Data.Common.DataColumnMapping("MaxSduSize", "MaxSduSize"), New System.Data.Common.DataColumnMapping("MinPolicedSize", "MinPolicedSize"), New System.Data.Common.DataColumnMapping("NumThreads", "NumThreads"), New System.Data.Common.DataColumnMapping("PeakBandwidth", "PeakBandwidth"), New System.Data.Common.DataColumnMapping("PriorityId", "PriorityId"), New System.Data.Common.DataColumnMapping("PriorityName", "PriorityName"), New System.Data.Common.DataColumnMapping("ServiceType", "ServiceType"), New System.Data.Common.DataColumnMapping("TaskPriority", "TaskPriority"), New System.Data.Common.DataColumnMapping("TokenBucketSize", "TokenBucketSize"), New System.Data.Common.DataColumnMapping("TokenRate", "TokenRate"), New System.Data.Common.DataColumnMapping("UseQOS", "UseQOS")})})
        Me.FdaSQLPriorityDefinitions.UpdateCommand = Me.SqlCommand4
        '
        'SqlCommand1
        '
        Me.SqlCommand1.CommandText = "DELETE FROM PriorityDefinitions" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "WHERE        (PriorityId = @Original" & _
            "_PriorityId)"
        Me.SqlCommand1.Connection = Me.SqlConnection
        Me.SqlCommand1.Parameters.AddRange(New System.Data.SqlClient.SqlParameter() {New System.Data.SqlClient.SqlParameter("@Original_PriorityId", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "PriorityId", System.Data.DataRowVersion.Original, Nothing)})
        '
        'SqlCommand2
        '
        Me.SqlCommand2.CommandText = resources.GetString("SqlCommand2.CommandText")
        Me.SqlCommand2.Connection = Me.SqlConnection
        Me.SqlCommand2.Parameters.AddRange(New System.Data.SqlClient.SqlParameter() {New System.Data.SqlClient.SqlParameter("@DelayVariation", System.Data.SqlDbType.Int, 0, "DelayVariation"), New System.Data.SqlClient.SqlParameter("@EventDelay", System.Data.SqlDbType.Float, 0, "EventDelay"), New System.Data.SqlClient.SqlParameter("@Flags", System.Data.SqlDbType.Int, 0, "Flags"), New System.Data.SqlClient.SqlParameter("@LastAlterDate", System.Data.SqlDbType.DateTime, 0, "LastAlterDate"), New System.Data.SqlClient.SqlParameter("@LastAlterUser", System.Data.SqlDbType.NVarChar, 0, "LastAlterUser"), New System.Data.SqlClient.SqlParameter("@Latency", System.Data.SqlDbType.Int, 0, "Latency"), New System.Data.SqlClient.SqlParameter("@MaxNetLoad", System.Data.SqlDbType.TinyInt, 0, "MaxNetLoad"), New System.Data.SqlClient.SqlParameter("@MaxSduSize", System.Data.SqlDbType.Int, 0, "MaxSduSize"), New System.Data.SqlClient.SqlParameter("@MinPolicedSize", System.Data.SqlDbType.Int, 0, "MinPolicedSize"), New System.Data.SqlClient.SqlParameter("@NumThreads", System.Data.SqlDbType.Int, 0, "NumThreads"), New System.Data.SqlClient.SqlParameter("@PeakBandwidth", System.Data.SqlDbType.Int, 0, "PeakBandwidth"), New System.Data.SqlClient.SqlParameter("@PriorityId", System.Data.SqlDbType.Int, 0, "PriorityId"), New System.Data.SqlClient.SqlParameter("@PriorityName", System.Data.SqlDbType.NVarChar, 0, "PriorityName"), New System.Data.SqlClient.SqlParameter("@ServiceType", System.Data.SqlDbType.Int, 0, "ServiceType"), New System.Data.SqlClient.SqlParameter("@TaskPriority", System.Data.SqlDbType.Int, 0, "TaskPriority"), New System.Data.SqlClient.SqlParameter("@TokenBucketSize", System.Data.SqlDbType.Int, 0, "TokenBucketSize"), New System.Data.SqlClient.SqlParameter("@TokenRate", System.Data.SqlDbType.Int, 0, "TokenRate"), New System.Data.SqlClient.SqlParameter("@UseQOS", System.Data.SqlDbType.Bit, 0, "UseQOS")})
        '
        'SqlCommand3
        '
        Me.SqlCommand3.CommandText = resources.GetString("SqlCommand3.CommandText")
        Me.SqlCommand3.Connection = Me.SqlConnection
        '
        'SqlCommand4
        '
        Me.SqlCommand4.CommandText = resources.GetString("SqlCommand4.CommandText")
        Me.SqlCommand4.Connection = Me.SqlConnection
        Me.SqlCommand4.Parameters.AddRange(New System.Data.SqlClient.SqlParameter() {New System.Data.SqlClient.SqlParameter("@DelayVariation", System.Data.SqlDbType.Int, 4, "DelayVariation"), New System.Data.SqlClient.SqlParameter("@EventDelay", System.Data.SqlDbType.Float, 8, "EventDelay"), New System.Data.SqlClient.SqlParameter("@Flags", System.Data.SqlDbType.Int, 4, "Flags"), New System.Data.SqlClient.SqlParameter("@LastAlterDate", System.Data.SqlDbType.DateTime, 8, "LastAlterDate"), New System.Data.SqlClient.SqlParameter("@LastAlterUser", System.Data.SqlDbType.NVarChar, 254, "LastAlterUser"), New System.Data.SqlClient.SqlParameter("@Latency", System.Data.SqlDbType.Int, 4, "Latency"), New System.Data.SqlClient.SqlParameter("@MaxNetLoad", System.Data.SqlDbType.TinyInt, 1, "MaxNetLoad"), New System.Data.SqlClient.SqlParameter("@MaxSduSize", System.Data.SqlDbType.Int, 4, "MaxSduSize"), New System.Data.SqlClient.SqlParameter("@MinPolicedSize", System.Data.SqlDbType.Int, 4, "MinPolicedSize"), New System.Data.SqlClient.SqlParameter("@NumThreads", System.Data.SqlDbType.Int, 4, "NumThreads"), New System.Data.SqlClient.SqlParameter("@PeakBandwidth", System.Data.SqlDbType.Int, 4, "PeakBandwidth"), New System.Data.SqlClient.SqlParameter("@PriorityId", System.Data.SqlDbType.Int, 4, "PriorityId"), New System.Data.SqlClient.SqlParameter("@PriorityName", System.Data.SqlDbType.NVarChar, 254, "PriorityName"), New System.Data.SqlClient.SqlParameter("@ServiceType", System.Data.SqlDbType.Int, 4, "ServiceType"), New System.Data.SqlClient.SqlParameter("@TaskPriority", System.Data.SqlDbType.Int, 4, "TaskPriority"), New System.Data.SqlClient.SqlParameter("@TokenBucketSize", System.Data.SqlDbType.Int, 4, "TokenBucketSize"), New System.Data.SqlClient.SqlParameter("@TokenRate", System.Data.SqlDbType.Int, 4, "TokenRate"), New System.Data.SqlClient.SqlParameter("@UseQOS", System.Data.SqlDbType.Bit, 1, "UseQOS"), New System.Data.SqlClient.SqlParameter("@Original_PriorityId", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.Input, False, CType(0, Byte), CType(0, Byte), "PriorityId", System.Data.DataRowVersion.Original, Nothing)})
        '
        'FSPIDesktop
        '
        Me.AcceptButton = Me.cmdApply
        Me.AccessibleRole = System.Windows.Forms.AccessibleRole.Application
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.cmdCancel
        Me.Controls.Add(Me.PanelBody)
        Me.Controls.Add(Me._FSPIDesktop_Toolbars_Dock_Area_Left)
        Me.Controls.Add(Me._FSPIDesktop_Toolbars_Dock_Area_Right)
        Me.Controls.Add(Me._FSPIDesktop_Toolbars_Dock_Area_Top)
        Me.Controls.Add(Me._FSPIDesktop_Toolbars_Dock_Area_Bottom)
        Me.Controls.Add(Me.StatusStrip)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.HelpButton = True
        Me.KeyPreview = True
        Me.Name = Me.ModuleName
        CType(Me.ToolBarMgr, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TreeView, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelBody.ResumeLayout(False)
        CType(Me.PropertySheetPanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PropertySheetPanel.ResumeLayout(False)
        Me.PropertySheetPanel.PerformLayout()
        CType(Me.txtObjectName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.imagePropertyType, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TabStrip, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabStrip.ResumeLayout(False)
        Me.SharedTabPage.ResumeLayout(False)
        Me.StatusStrip.ResumeLayout(False)
        Me.StatusStrip.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
