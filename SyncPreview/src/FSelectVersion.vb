' Shows a dialog listing the stored versions of one file and lets the user choose one to apply to
' a preview object. The constructor builds the columns and leaves the list disabled. SetVersions
' then fills the list from a native buffer, and GetVersion enables it. On Select, the chosen row's
' dates, attributes, size and version number are written into CPreview, so CPreview must be
' assigned before that button is pressed.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Friend Class FSelectVersion
	Inherits System.Windows.Forms.Form
	
	Const ModuleName As String = "FSelectVersion"
	
	''' <summary>
	''' Values index ListViewItem.SubItems, where index 0 is the item's own text (the version
	''' number), so colEventDate through colEvent address cells 1 to 6.
	''' </summary>
	Private Enum ListColumns
		colVersion
		colEventDate
		colModDate
		colCreateDate
		colSize
		colAttributes
		colEvent
	End Enum
	
	Private SelectedIdx As Integer
	Private LastColumnSorted As Integer
	Public CPreview As FSyncPreview
	
	''' <summary>
	''' Me.New() runs the parameterless constructor first so that txtFilePath and listVersions exist
	''' before they are used. Each column width is measured from a sample string in the form's font
	''' rather than from its translated header text.
	''' </summary>
	Public Sub New(ByRef FilePath As String)
		Me.New()
		txtFilePath.Text = FilePath
		Dim ListColumnHdr As System.Windows.Forms.ColumnHeader
		Dim ColWidth As Single
		With listVersions.Columns
			.Clear()
			ListColumnHdr = New System.Windows.Forms.ColumnHeader()
			ColWidth = TextWidth("Version")
			ListColumnHdr.Text = SPIMsgManager.SPI_Msg(3599)
			ListColumnHdr.Width = ColWidth
			ListColumnHdr.TextAlign = System.Windows.Forms.HorizontalAlignment.Left
			.Add(ListColumnHdr)
			ListColumnHdr = New System.Windows.Forms.ColumnHeader()
			ColWidth = TextWidth("12/25/95 12:01 AM")
			ListColumnHdr.Text = SPIMsgManager.SPI_Msg(3600)
			ListColumnHdr.Width = ColWidth
			ListColumnHdr.TextAlign = System.Windows.Forms.HorizontalAlignment.Left
			.Add(ListColumnHdr)
			ListColumnHdr = New System.Windows.Forms.ColumnHeader()
			ColWidth = TextWidth("12/25/95 12:01 AM")
			ListColumnHdr.Text = SPIMsgManager.SPI_Msg(1795)
			ListColumnHdr.Width = ColWidth
			ListColumnHdr.TextAlign = System.Windows.Forms.HorizontalAlignment.Left
			.Add(ListColumnHdr)
			ListColumnHdr = New System.Windows.Forms.ColumnHeader()
			ColWidth = TextWidth("12/25/95 12:01 AM")
			ListColumnHdr.Text = SPIMsgManager.SPI_Msg(3601)
			ListColumnHdr.Width = ColWidth
			ListColumnHdr.TextAlign = System.Windows.Forms.HorizontalAlignment.Left
			.Add(ListColumnHdr)
			ListColumnHdr = New System.Windows.Forms.ColumnHeader()
			ColWidth = TextWidth("99999 KB")
			ListColumnHdr.Text = SPIMsgManager.SPI_Msg(1791)
			ListColumnHdr.Width = ColWidth
			ListColumnHdr.TextAlign = System.Windows.Forms.HorizontalAlignment.Left
			.Add(ListColumnHdr)
			ListColumnHdr = New System.Windows.Forms.ColumnHeader()
			ColWidth = TextWidth("RHSA")
			ListColumnHdr.Text = SPIMsgManager.SPI_Msg(1797)
			ListColumnHdr.Width = ColWidth
			ListColumnHdr.TextAlign = System.Windows.Forms.HorizontalAlignment.Left
			.Add(ListColumnHdr)
			ListColumnHdr = New System.Windows.Forms.ColumnHeader()
			ColWidth = TextWidth("Archived File")
			ListColumnHdr.Text = SPIMsgManager.SPI_Msg(3602)
			ListColumnHdr.Width = ColWidth
			ListColumnHdr.TextAlign = System.Windows.Forms.HorizontalAlignment.Left
			.Add(ListColumnHdr)
		End With
		' The list stays disabled until GetVersion enables it.
		listVersions.Enabled = False
	End Sub
	
	''' <summary>
	''' The buffer is read as one header followed directly by RecCnt records of fixed marshalled
	''' size. Returns True if any record had version number 0; those records are counted but not
	''' listed.
	''' </summary>
	Public Function SetVersions(ByRef VersionsBuf As System.IntPtr) As Boolean
		Dim RecIdx As Integer
		Dim VersionsList As SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsg_VersionsListHdr
		Dim VersionsListRec As SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsg_VersionsListRec
		Dim CurPtr As System.IntPtr
		Dim Item As System.Windows.Forms.ListViewItem
		Dim ColIdx As Integer
		Dim LastRHSA As String
		Dim NonPrimaryVersion As Boolean
		
		LastRHSA = ""
		VersionsList = CType(System.Runtime.InteropServices.Marshal.PtrToStructure(VersionsBuf, GetType(SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsg_VersionsListHdr)), SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsg_VersionsListHdr)
		' The first record starts right after the header, at header address plus SizeOf(header).
		CurPtr = New System.IntPtr(VersionsBuf.ToInt64() + System.Runtime.InteropServices.Marshal.SizeOf(VersionsList))
		
		If VersionsList.RecCnt > 0 Then
			For RecIdx = 1 To VersionsList.RecCnt
				VersionsListRec = CType(System.Runtime.InteropServices.Marshal.PtrToStructure(CurPtr, GetType(SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsg_VersionsListRec)), SyncAsyncMsgsLib.SyncAsyncMsgs.AgentMsg_VersionsListRec)
				If SPIMsgManager.cSPI.cSPILog.LogIsActive Then _
					SPIMsgManager.cSPI.cSPILog.InsertMsg(VersionsListRec.ToString(), True, True)
				If VersionsListRec.VersionNumber = 0 Then
					NonPrimaryVersion = True
				Else
					Item = New System.Windows.Forms.ListViewItem()
					Item.Text = CStr(VersionsListRec.VersionNumber)
					Select Case VersionsListRec.EntryType
						Case "D"c, "R"c
							Item.ImageIndex = ListViewIcons.SPILISTVIEW_REMOVE
						Case "A"c
							Item.ImageIndex = ListViewIcons.SPILISTVIEW_ERROR
						Case Else
							Item.ImageIndex = ListViewIcons.SPILISTVIEW_FILE
					End Select
					' Tag holds the 1-based record position, which counts skipped version-0
					' records too.
					Item.Tag = RecIdx
					' Every cell is created empty first so the indexed assignments below cannot go
					' out of range.
					For ColIdx = 0 To listVersions.Columns.Count - 1
						Item.SubItems.Add("")
					Next ColIdx
					listVersions.Items.Add(Item)
					' The event date is the later of the two times; for example, ModDate 100 and
					' CreateDate 200 show the create time.
					If VersionsListRec.ModDate >= VersionsListRec.CreateDate Then
						Item.SubItems.Item(ListColumns.colEventDate).Text = System.DateTime.FromFileTime(VersionsListRec.ModDate).ToString("g")
					Else
						Item.SubItems.Item(ListColumns.colEventDate).Text = System.DateTime.FromFileTime(VersionsListRec.CreateDate).ToString("g")
					End If
					Item.SubItems.Item(ListColumns.colModDate).Text = System.DateTime.FromFileTime(VersionsListRec.ModDate).ToString("g")
					' The raw FILETIME values are kept in the tags because cmdSelect_Click reads
					' them back, and the "g" text loses seconds.
					Item.SubItems.Item(ListColumns.colModDate).Tag = VersionsListRec.ModDate
					Item.SubItems.Item(ListColumns.colCreateDate).Text = System.DateTime.FromFileTime(VersionsListRec.CreateDate).ToString("g")
					Item.SubItems.Item(ListColumns.colCreateDate).Tag = VersionsListRec.CreateDate
					Item.SubItems.Item(ListColumns.colSize).Text = SPIMsgManager.cSPI.SPI_FormatByteCount(CType(VersionsListRec.FileSize, Decimal), False, False, True)
					Item.SubItems.Item(ListColumns.colAttributes).Text = SPIMsgManager.cSPI.SPI_FormatFileAttr(VersionsListRec.Attributes)
					
					Select Case VersionsListRec.EntryType
						Case "D"c
							Item.SubItems.Item(ListColumns.colEvent).Text = SPIMsgManager.SPI_Msg(2759)
							Item.SubItems.Item(ListColumns.colSize).Text = "--"
						Case "R"c
							Item.SubItems.Item(ListColumns.colEvent).Text = SPIMsgManager.SPI_Msg(2760)
							Item.SubItems.Item(ListColumns.colSize).Text = "--"
						Case "A"c
							Item.SubItems.Item(ListColumns.colEvent).Text = SPIMsgManager.SPI_Msg(2761)
							' An "A" row shows the size text remembered from the most recent "P"
							' or default-case row above it, or an empty string if there was none.
							Item.SubItems.Item(ListColumns.colSize).Text = LastRHSA
						Case "B"c
							Item.SubItems.Item(ListColumns.colEvent).Text = SPIMsgManager.SPI_Msg(2762)
							Item.SubItems.Item(ListColumns.colSize).Text = "--"
						Case "P"c
							Item.SubItems.Item(ListColumns.colEvent).Text = SPIMsgManager.SPI_Msg(2763)
							
							' Remembers this row's formatted size for any later "A" row.
							LastRHSA = Item.SubItems.Item(ListColumns.colSize).Text
						Case Else
							Item.SubItems.Item(ListColumns.colEvent).Text = SPIMsgManager.SPI_Msg(2764)
							LastRHSA = Item.SubItems.Item(ListColumns.colSize).Text
					End Select
				End If
				' The pointer advances even for skipped records, which keeps it aligned with the
				' next record.
				CurPtr = New System.IntPtr(CurPtr.ToInt64() + System.Runtime.InteropServices.Marshal.SizeOf(VersionsListRec))
			Next RecIdx
		End If
		SetVersions = NonPrimaryVersion
	End Function
	
	''' <summary>
	''' Each SPI_RoutinePush is paired with the SPI_RoutinePop at the end. The form also takes its
	''' icon from the main preview form.
	''' </summary>
	Public Sub GetVersion()
		Dim CurProc As Integer
		
		CurProc = SPIMsgManager.cSPI.SPI_RoutinePush("FSelectVersion.GetVersion", STACK_ONLY)
		
		listVersions.Enabled = True
		
		lblStatus.Text = SPIMsgManager.SPI_Msg(3603)
		
		Me.Icon = MSPIPreview.frmSyncPreview.Icon
		
		Call SPIMsgManager.cSPI.SPI_RoutinePop(CurProc)
		
	End Sub
	
	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
		Me.DialogResult = Windows.Forms.DialogResult.Cancel
		Me.Close()
	End Sub
	
	Private Sub cmdSelect_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSelect.Click
		Dim Item As System.Windows.Forms.ListViewItem
		
		' With nothing selected, the user is warned, focus returns to the list and the dialog
		' stays open.
		If listVersions.SelectedItems.Count = 0 Then
			SPIMsgManager.cSPI.SPIMsgBox(SPIMsgManager.SPI_Msg(2765), MsgBoxStyle.OkOnly, "", MsgBoxResult.Cancel)
			listVersions.Focus()
		Else
			Item = listVersions.SelectedItems(0)
			' Dates come from the stored FILETIME values kept in the date cells' tags.
			' The FILETIME tick count (100 ns units) is divided by 1000, so one second
			' (10,000,000 ticks) becomes 10,000.
			CPreview.NewAlterDate = CDec(Item.SubItems(ListColumns.colModDate).Tag) / 1000
			' Attributes are rebuilt from the displayed letters, because the raw value is not kept
			' in the row.
			CPreview.NewAttr = FileAttrFromString(Item.SubItems(ListColumns.colAttributes).Text)
			CPreview.NewCreateDate = CDec(Item.SubItems(ListColumns.colCreateDate).Tag) / 1000
			' The size is parsed back from the cell text, which may be "--" or a borrowed size for
			' some event types.
			SPIMsgManager.cSPI.SPI_StringToByteCount(Item.SubItems(ListColumns.colSize).Text, CPreview.NewFileSize)
			CPreview.NewVersion = CInt(Item.Text)
			
			' Setting DialogResult before Close lets a modal caller see OK and read the values
			' just stored in CPreview.
			Me.DialogResult = Windows.Forms.DialogResult.OK
			Me.Close()
		End If
	End Sub
	
	''' <summary>
	''' Closes without touching CPreview.
	''' </summary>
	Private Sub cmdSkip_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSkip.Click
		SelectedIdx = 0
		Me.Close()
	End Sub
	
	Private Sub listVersions_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles listVersions.ColumnClick
    End Sub
	
	''' <summary>
	''' Uses the form's font unless another font is passed. The measured float width is rounded to
	''' an integer by CInt.
	''' </summary>
	Private Function TextWidth(ByRef StringText As String, Optional ByRef StringFont As System.Drawing.Font = Nothing) As Integer
		Using Gfx As System.Drawing.Graphics = Me.CreateGraphics
			If StringFont Is Nothing Then
				TextWidth = CInt(Gfx.MeasureString(StringText, Me.Font).Width)
			Else
				TextWidth = CInt(Gfx.MeasureString(StringText, StringFont).Width)
			End If
		End Using
	End Function
	
	''' <summary>
	''' ORs together one flag bit for each recognised letter and ignores any other character, so
	''' "RA" gives 1 Or 32 = 33. Repeated letters change nothing, and an empty string gives 0.
	''' </summary>
	Private Function FileAttrFromString(ByVal Attributes As String) As Integer
		Dim ScanPos As Integer
		Dim Letter As String
		
		FileAttrFromString = 0
		If Attributes.Length = 0 Then Exit Function
		
		For ScanPos = 0 To Attributes.Length - 1
			Letter = Attributes.Substring(ScanPos, 1)
			Select Case Letter
				Case "R"
					FileAttrFromString = FileAttrFromString Or 1
				Case "H"
					FileAttrFromString = FileAttrFromString Or 2
				Case "S"
					FileAttrFromString = FileAttrFromString Or 4
				Case "A"
					FileAttrFromString = FileAttrFromString Or 32 ' ARCHIVED.
				Case "C"
					FileAttrFromString = FileAttrFromString Or 2048 ' COMPRESSED.
				Case "O"
					FileAttrFromString = FileAttrFromString Or 4096
				Case "T"
					FileAttrFromString = FileAttrFromString Or 256 ' TEMP.
				Case "E"
					FileAttrFromString = FileAttrFromString Or 16384 ' ENCRYPTED.
			End Select
		Next ScanPos
		
	End Function
	
	Private Sub FSelectVersion_HelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles Me.HelpRequested
		Try 
			' Opens topic "0" of the shared help file and marks the event handled so the default
			' help handling does not also run; any exception is passed to DebugNotify.
			System.Windows.Forms.Help.ShowHelp(Me, MSPIPreview.cSyncCommon.HelpNamespace, System.Windows.Forms.HelpNavigator.TopicId, "0")
			hlpevent.Handled = True
		Catch excep As Exception
			MSPIPreview.cSyncCommon.DebugNotify(excep, "", MsgBoxStyle.Critical)
		End Try
	End Sub
End Class
