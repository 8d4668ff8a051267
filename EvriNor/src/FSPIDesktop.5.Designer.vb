Partial Class FSPIDesktop
    Inherits System.Windows.Forms.Form

    Friend WithEvents cmdCancel As Infragistics.Win.Misc.UltraButton
    Friend WithEvents cmdApply As Infragistics.Win.Misc.UltraButton
    Friend WithEvents txtObjectName As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents lblObjType As System.Windows.Forms.Label
    Friend WithEvents TabStrip As Infragistics.Win.UltraWinTabControl.UltraTabStripControl
    Friend WithEvents SharedTabPage As Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage
    Friend WithEvents panelPropContainer As System.Windows.Forms.Panel
    Public WithEvents imagePropertyType As System.Windows.Forms.PictureBox
    Friend WithEvents SqlSelectCommand16 As System.Data.SqlClient.SqlCommand
    Friend WithEvents SqlInsertCommand16 As System.Data.SqlClient.SqlCommand
    Friend WithEvents SqlUpdateCommand16 As System.Data.SqlClient.SqlCommand
    Friend WithEvents SqlDeleteCommand16 As System.Data.SqlClient.SqlCommand
    Friend WithEvents FdaSQLSPI_Control As System.Data.SqlClient.SqlDataAdapter
    Friend WithEvents StatusStrip As System.Windows.Forms.StatusStrip
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents PropertySheetPanel As Infragistics.Win.Misc.UltraGroupBox
    Friend WithEvents FdaSQLPriorityDefinitions As System.Data.SqlClient.SqlDataAdapter
    Friend WithEvents SqlCommand1 As System.Data.SqlClient.SqlCommand
    Friend WithEvents SqlCommand2 As System.Data.SqlClient.SqlCommand
    Friend WithEvents SqlCommand3 As System.Data.SqlClient.SqlCommand
    Friend WithEvents SqlCommand4 As System.Data.SqlClient.SqlCommand
End Class
