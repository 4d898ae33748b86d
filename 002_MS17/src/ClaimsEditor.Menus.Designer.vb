Partial Public Class ClaimsEditor
    Inherits CMLibrary.WinPart
    Implements PMS.IClaimsEditor

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponentPart4()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ClaimsEditor))
        '
        'cbBillingMethod
        '
        Me.cbBillingMethod.Items.AddRange(New Object() {resources.GetString("cbBillingMethod.Items"), resources.GetString("cbBillingMethod.Items1")})
        Me.cbBillingMethod.Name = "cbBillingMethod"
        Me.cbBillingMethod.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        '
        'ImageCollection2
        '
        Me.ImageCollection2.ImageStream = CType(resources.GetObject("ImageCollection2.ImageStream"), DevExpress.Utils.ImageCollectionStreamer)
        '
        'BarManager1
        '
        Me.BarManager1.Bars.AddRange(New DevExpress.XtraBars.Bar() {Me.mnClaimsEditor})
        Me.BarManager1.DockControls.Add(Me.barDockControlTop)
        Me.BarManager1.DockControls.Add(Me.barDockControlBottom)
        Me.BarManager1.DockControls.Add(Me.barDockControlLeft)
        Me.BarManager1.DockControls.Add(Me.barDockControlRight)
        Me.BarManager1.Form = Me
        Me.BarManager1.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.btSave, Me.btCancel, Me.mnuSend, Me.btSendAllStatus, Me.mnuSelect, Me.ckExcludeDone, Me.btPrint, Me.btAddRemove, Me.ckPrimaryNotDone, Me.ckSecondaryNotDone, Me.BarSubItem1, Me.BarSubItem2, Me.btPrimaryReady, Me.btPrimaryNotDone, Me.btSecondaryReady, Me.btSecondaryNotDone, Me.BarSubItem3, Me.btAllReady, Me.btAllNotDone, Me.btClose, Me.mnuSendClaims, Me.btSendAllClaims, Me.listReceivers, Me.btLabel, Me.cbPriStatus, Me.cbSecStatus, Me.cbAllStatus, Me.mnuValidate, Me.btValidateAllReceivers, Me.listVReceivers, Me.tbFilter, Me.btSelectAll, Me.mnuStatusRequests, Me.listStatusReceivers, Me.mnuEligibility, Me.btSendAllEligibility, Me.listEligibilityReceivers, Me.BarSubItem4, Me.btPrintEdits})
        Me.BarManager1.MainMenu = Me.mnClaimsEditor
        Me.BarManager1.MaxItemId = 72
        Me.BarManager1.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.lbReceiver, Me.lbPriStatus, Me.lbSecStatus, Me.lbAllStatus})
        '
        'mnClaimsEditor
        '
        Me.mnClaimsEditor.BarName = resources.GetString("mnClaimsEditor.BarName")
        Me.mnClaimsEditor.DockCol = 0
        Me.mnClaimsEditor.DockRow = 0
        Me.mnClaimsEditor.DockStyle = DevExpress.XtraBars.BarDockStyle.Top
        Me.mnClaimsEditor.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.btLabel), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.mnuSelect, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.btSave, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.btCancel, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.BarSubItem4, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.mnuValidate, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.mnuSend, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.btAddRemove, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.tbFilter, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.btClose, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph)})
        Me.mnClaimsEditor.OptionsBar.MultiLine = True
        Me.mnClaimsEditor.OptionsBar.UseWholeRow = True
        Me.mnClaimsEditor.Text = resources.GetString("mnClaimsEditor.Text")
        '
        'btLabel
        '
        Me.btLabel.Border = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        Me.btLabel.Caption = resources.GetString("btLabel.Caption")
        Me.btLabel.Id = 56
        Me.btLabel.Name = resources.GetString("btLabel.Name")
        Me.btLabel.OwnFont = New System.Drawing.Font(resources.GetString("btLabel.OwnFont"), 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btLabel.TextAlignment = System.Drawing.StringAlignment.Near
        Me.btLabel.UseOwnFont = True
        '
        'mnuSelect
        '
        Me.mnuSelect.Caption = resources.GetString("mnuSelect.Caption")
        Me.mnuSelect.Glyph = Global.MS17.My.Resources.Resources.View_Database_16_n_p8
        Me.mnuSelect.Id = 29
        Me.mnuSelect.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.BarSubItem1), New DevExpress.XtraBars.LinkPersistInfo(Me.BarSubItem2), New DevExpress.XtraBars.LinkPersistInfo(Me.BarSubItem3), New DevExpress.XtraBars.LinkPersistInfo(Me.btSelectAll)})
        Me.mnuSelect.Name = resources.GetString("mnuSelect.Name")
        '
        'BarSubItem1
        '
        Me.BarSubItem1.Caption = resources.GetString("BarSubItem1.Caption")
        Me.BarSubItem1.Glyph = Global.MS17.My.Resources.Resources.tlist1
        Me.BarSubItem1.Id = 40
        Me.BarSubItem1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.btPrimaryReady), New DevExpress.XtraBars.LinkPersistInfo(Me.btPrimaryNotDone), New DevExpress.XtraBars.LinkPersistInfo(Me.cbPriStatus, True)})
        Me.BarSubItem1.Name = resources.GetString("BarSubItem1.Name")
        '
        'btPrimaryReady
        '
        Me.btPrimaryReady.Caption = resources.GetString("btPrimaryReady.Caption")
        Me.btPrimaryReady.Glyph = Global.MS17.My.Resources.Resources.taskdone1
        Me.btPrimaryReady.Id = 42
        Me.btPrimaryReady.Name = resources.GetString("btPrimaryReady.Name")
        '
        'btPrimaryNotDone
        '
        Me.btPrimaryNotDone.Caption = resources.GetString("btPrimaryNotDone.Caption")
        Me.btPrimaryNotDone.Glyph = Global.MS17.My.Resources.Resources.fragment1
        Me.btPrimaryNotDone.Id = 43
        Me.btPrimaryNotDone.Name = resources.GetString("btPrimaryNotDone.Name")
        '
        'cbPriStatus
        '
        Me.cbPriStatus.Caption = resources.GetString("cbPriStatus.Caption")
        Me.cbPriStatus.Edit = Me.lbPriStatus
        Me.cbPriStatus.Id = 57
        Me.cbPriStatus.Name = resources.GetString("cbPriStatus.Name")
        '
        'lbPriStatus
        '
        Me.lbPriStatus.AutoHeight = False
        Me.lbPriStatus.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.lbPriStatus.Columns.AddRange(New DevExpress.XtraEditors.Controls.LookUpColumnInfo() {New DevExpress.XtraEditors.Controls.LookUpColumnInfo(resources.GetString("lbPriStatus.Columns"), resources.GetString("lbPriStatus.Columns1"), 37, DevExpress.Utils.FormatType.None, "", True, DevExpress.Utils.HorzAlignment.Near), New DevExpress.XtraEditors.Controls.LookUpColumnInfo(resources.GetString("lbPriStatus.Columns2"), resources.GetString("lbPriStatus.Columns3"), 32, DevExpress.Utils.FormatType.None, "", True, DevExpress.Utils.HorzAlignment.Near)})
        Me.lbPriStatus.DataSource = Me.ClaimStatusPickListBindingSource
        Me.lbPriStatus.Name = resources.GetString("lbPriStatus.Name")
        Me.lbPriStatus.NullText = ""
        '
        'BarSubItem2
        '
        Me.BarSubItem2.Caption = resources.GetString("BarSubItem2.Caption")
        Me.BarSubItem2.Glyph = Global.MS17.My.Resources.Resources.tlist2
        Me.BarSubItem2.Id = 41
        Me.BarSubItem2.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.btSecondaryReady), New DevExpress.XtraBars.LinkPersistInfo(Me.btSecondaryNotDone), New DevExpress.XtraBars.LinkPersistInfo(Me.cbSecStatus, True)})
        Me.BarSubItem2.Name = resources.GetString("BarSubItem2.Name")
        '
        'btSecondaryReady
        '
        Me.btSecondaryReady.Caption = resources.GetString("btSecondaryReady.Caption")
        Me.btSecondaryReady.Glyph = Global.MS17.My.Resources.Resources.taskdone2
        Me.btSecondaryReady.Id = 44
        Me.btSecondaryReady.Name = resources.GetString("btSecondaryReady.Name")
        '
        'btSecondaryNotDone
        '
        Me.btSecondaryNotDone.Caption = resources.GetString("btSecondaryNotDone.Caption")
        Me.btSecondaryNotDone.Glyph = Global.MS17.My.Resources.Resources.fragment2
        Me.btSecondaryNotDone.Id = 45
        Me.btSecondaryNotDone.Name = resources.GetString("btSecondaryNotDone.Name")
        '
        'cbSecStatus
        '
        Me.cbSecStatus.Caption = resources.GetString("cbSecStatus.Caption")
        Me.cbSecStatus.Edit = Me.lbSecStatus
        Me.cbSecStatus.Id = 58
        Me.cbSecStatus.Name = resources.GetString("cbSecStatus.Name")
        '
        'lbSecStatus
        '
        Me.lbSecStatus.AutoHeight = False
        Me.lbSecStatus.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.lbSecStatus.Columns.AddRange(New DevExpress.XtraEditors.Controls.LookUpColumnInfo() {New DevExpress.XtraEditors.Controls.LookUpColumnInfo(resources.GetString("lbSecStatus.Columns"), resources.GetString("lbSecStatus.Columns1"), 37, DevExpress.Utils.FormatType.None, "", True, DevExpress.Utils.HorzAlignment.Near), New DevExpress.XtraEditors.Controls.LookUpColumnInfo(resources.GetString("lbSecStatus.Columns2"), resources.GetString("lbSecStatus.Columns3"), 32, DevExpress.Utils.FormatType.None, "", True, DevExpress.Utils.HorzAlignment.Near)})
        Me.lbSecStatus.DataSource = Me.ClaimStatusPickListBindingSource
        Me.lbSecStatus.Name = resources.GetString("lbSecStatus.Name")
        Me.lbSecStatus.NullText = ""
        '
        'BarSubItem3
        '
        Me.BarSubItem3.Caption = resources.GetString("BarSubItem3.Caption")
        Me.BarSubItem3.Glyph = Global.MS17.My.Resources.Resources.Task_List_16_n_p
        Me.BarSubItem3.Id = 46
        Me.BarSubItem3.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.btAllReady), New DevExpress.XtraBars.LinkPersistInfo(Me.btAllNotDone), New DevExpress.XtraBars.LinkPersistInfo(Me.cbAllStatus, True)})
        Me.BarSubItem3.Name = resources.GetString("BarSubItem3.Name")
        '
        'btAllReady
        '
        Me.btAllReady.Caption = resources.GetString("btAllReady.Caption")
        Me.btAllReady.Glyph = Global.MS17.My.Resources.Resources.Task_Done_16_n_p
        Me.btAllReady.Id = 47
        Me.btAllReady.Name = resources.GetString("btAllReady.Name")
        '
        'btAllNotDone
        '
        Me.btAllNotDone.Caption = resources.GetString("btAllNotDone.Caption")
        Me.btAllNotDone.Glyph = Global.MS17.My.Resources.Resources.fragmentblank
        Me.btAllNotDone.Id = 48
        Me.btAllNotDone.Name = resources.GetString("btAllNotDone.Name")
        '
        'cbAllStatus
        '
        Me.cbAllStatus.Caption = resources.GetString("cbAllStatus.Caption")
        Me.cbAllStatus.Edit = Me.lbAllStatus
        Me.cbAllStatus.Id = 59
        Me.cbAllStatus.Name = resources.GetString("cbAllStatus.Name")
        '
        'lbAllStatus
        '
        Me.lbAllStatus.AutoHeight = False
        Me.lbAllStatus.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.lbAllStatus.Columns.AddRange(New DevExpress.XtraEditors.Controls.LookUpColumnInfo() {New DevExpress.XtraEditors.Controls.LookUpColumnInfo(resources.GetString("lbAllStatus.Columns"), resources.GetString("lbAllStatus.Columns1"), 37, DevExpress.Utils.FormatType.None, "", True, DevExpress.Utils.HorzAlignment.Near), New DevExpress.XtraEditors.Controls.LookUpColumnInfo(resources.GetString("lbAllStatus.Columns2"), resources.GetString("lbAllStatus.Columns3"), 32, DevExpress.Utils.FormatType.None, "", True, DevExpress.Utils.HorzAlignment.Near)})
        Me.lbAllStatus.DataSource = Me.ClaimStatusPickListBindingSource
        Me.lbAllStatus.Name = resources.GetString("lbAllStatus.Name")
        Me.lbAllStatus.NullText = ""
        '
        'btSelectAll
        '
        Me.btSelectAll.Caption = resources.GetString("btSelectAll.Caption")
        Me.btSelectAll.Glyph = Global.MS17.My.Resources.Resources.Database_16_n_p
        Me.btSelectAll.Id = 64
        Me.btSelectAll.Name = resources.GetString("btSelectAll.Name")
        '
        'btSave
        '
        Me.btSave.Caption = resources.GetString("btSave.Caption")
        Me.btSave.Glyph = Global.MS17.My.Resources.Resources.Green_Checkmark_16_n_p8
        Me.btSave.Id = 18
        Me.btSave.Name = resources.GetString("btSave.Name")
        '
        'btCancel
        '
        Me.btCancel.Caption = resources.GetString("btCancel.Caption")
        Me.btCancel.Glyph = Global.MS17.My.Resources.Resources.Red_Delete_16_n_p8
        Me.btCancel.Id = 19
        Me.btCancel.Name = resources.GetString("btCancel.Name")
        '
        'BarSubItem4
        '
        Me.BarSubItem4.Caption = resources.GetString("BarSubItem4.Caption")
        Me.BarSubItem4.Glyph = Global.MS17.My.Resources.Resources.Printer_16_n_p8
        Me.BarSubItem4.Id = 70
        Me.BarSubItem4.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.btPrint, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(Me.btPrintEdits)})
        Me.BarSubItem4.Name = resources.GetString("BarSubItem4.Name")
        '
        'btPrint
        '
        Me.btPrint.Caption = resources.GetString("btPrint.Caption")
        Me.btPrint.Glyph = Global.MS17.My.Resources.Resources.Text_Document_16_n_p
        Me.btPrint.Id = 34
        Me.btPrint.Name = resources.GetString("btPrint.Name")
        '
        'btPrintEdits
        '
        Me.btPrintEdits.Caption = resources.GetString("btPrintEdits.Caption")
        Me.btPrintEdits.Glyph = Global.MS17.My.Resources.Resources.Task_List_16_n_p
        Me.btPrintEdits.Id = 71
        Me.btPrintEdits.Name = resources.GetString("btPrintEdits.Name")
        '
        'mnuValidate
        '
        Me.mnuValidate.Caption = resources.GetString("mnuValidate.Caption")
        Me.mnuValidate.Glyph = Global.MS17.My.Resources.Resources.Task_Done_16_n_p
        Me.mnuValidate.Id = 60
        Me.mnuValidate.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.btValidateAllReceivers), New DevExpress.XtraBars.LinkPersistInfo(Me.listVReceivers)})
        Me.mnuValidate.Name = resources.GetString("mnuValidate.Name")
        '
        'btValidateAllReceivers
        '
        Me.btValidateAllReceivers.Caption = resources.GetString("btValidateAllReceivers.Caption")
        Me.btValidateAllReceivers.Id = 61
        Me.btValidateAllReceivers.Name = resources.GetString("btValidateAllReceivers.Name")
        '
        'listVReceivers
        '
        Me.listVReceivers.Caption = resources.GetString("listVReceivers.Caption")
        Me.listVReceivers.Id = 62
        Me.listVReceivers.Name = resources.GetString("listVReceivers.Name")
        '
        'mnuSend
        '
        Me.mnuSend.Caption = resources.GetString("mnuSend.Caption")
        Me.mnuSend.Glyph = Global.MS17.My.Resources.Resources.Upload_to_Web_16_n_p8
        Me.mnuSend.Id = 24
        Me.mnuSend.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.mnuSendClaims), New DevExpress.XtraBars.LinkPersistInfo(Me.mnuStatusRequests), New DevExpress.XtraBars.LinkPersistInfo(Me.mnuEligibility)})
        Me.mnuSend.Name = resources.GetString("mnuSend.Name")
        '
        'mnuSendClaims
        '
        Me.mnuSendClaims.Caption = resources.GetString("mnuSendClaims.Caption")
        Me.mnuSendClaims.Id = 51
        Me.mnuSendClaims.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(DevExpress.XtraBars.BarLinkUserDefines.PaintStyle, Me.btSendAllClaims, DevExpress.XtraBars.BarItemPaintStyle.CaptionGlyph), New DevExpress.XtraBars.LinkPersistInfo(Me.listReceivers)})
        Me.mnuSendClaims.Name = resources.GetString("mnuSendClaims.Name")
        '
        'btSendAllClaims
        '
        Me.btSendAllClaims.Caption = resources.GetString("btSendAllClaims.Caption")
        Me.btSendAllClaims.Id = 52
        Me.btSendAllClaims.Name = resources.GetString("btSendAllClaims.Name")
        '
        'listReceivers
        '
        Me.listReceivers.Caption = resources.GetString("listReceivers.Caption")
        Me.listReceivers.Id = 55
        Me.listReceivers.Name = resources.GetString("listReceivers.Name")
        '
        'mnuStatusRequests
        '
        Me.mnuStatusRequests.Caption = resources.GetString("mnuStatusRequests.Caption")
        Me.mnuStatusRequests.Id = 65
        Me.mnuStatusRequests.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.btSendAllStatus), New DevExpress.XtraBars.LinkPersistInfo(Me.listStatusReceivers)})
        Me.mnuStatusRequests.Name = resources.GetString("mnuStatusRequests.Name")
        '
        'btSendAllStatus
        '
        Me.btSendAllStatus.Caption = resources.GetString("btSendAllStatus.Caption")
        Me.btSendAllStatus.Id = 26
        Me.btSendAllStatus.Name = resources.GetString("btSendAllStatus.Name")
        '
        'listStatusReceivers
        '
        Me.listStatusReceivers.Caption = resources.GetString("listStatusReceivers.Caption")
        Me.listStatusReceivers.Id = 66
        Me.listStatusReceivers.Name = resources.GetString("listStatusReceivers.Name")
        '
        'mnuEligibility
        '
        Me.mnuEligibility.Caption = resources.GetString("mnuEligibility.Caption")
        Me.mnuEligibility.Id = 67
        Me.mnuEligibility.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.btSendAllEligibility), New DevExpress.XtraBars.LinkPersistInfo(Me.listEligibilityReceivers)})
        Me.mnuEligibility.Name = resources.GetString("mnuEligibility.Name")
        '
        'btSendAllEligibility
        '
        Me.btSendAllEligibility.Caption = resources.GetString("btSendAllEligibility.Caption")
        Me.btSendAllEligibility.Id = 68
        Me.btSendAllEligibility.Name = resources.GetString("btSendAllEligibility.Name")
        '
        'listEligibilityReceivers
        '
        Me.listEligibilityReceivers.Caption = resources.GetString("listEligibilityReceivers.Caption")
        Me.listEligibilityReceivers.Id = 69
        Me.listEligibilityReceivers.Name = resources.GetString("listEligibilityReceivers.Name")
        '
        'btAddRemove
        '
        Me.btAddRemove.Caption = resources.GetString("btAddRemove.Caption")
        Me.btAddRemove.Glyph = Global.MS17.My.Resources.Resources.Tile_Horizontally_16_n_p
        Me.btAddRemove.Id = 35
        Me.btAddRemove.Name = resources.GetString("btAddRemove.Name")
        '
        'tbFilter
        '
        Me.tbFilter.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Right
        Me.tbFilter.Caption = resources.GetString("tbFilter.Caption")
        Me.tbFilter.Glyph = Global.MS17.My.Resources.Resources.fragmentblank
        Me.tbFilter.Id = 63
        Me.tbFilter.Name = resources.GetString("tbFilter.Name")
        Me.tbFilter.TextAlignment = System.Drawing.StringAlignment.Near
        '
        'btClose
        '
        Me.btClose.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Right
        Me.btClose.Caption = resources.GetString("btClose.Caption")
        Me.btClose.Glyph = Global.MS17.My.Resources.Resources.Exit_Door_1_16_n_p
        Me.btClose.Id = 49
        Me.btClose.Name = resources.GetString("btClose.Name")
        '
        'ckExcludeDone
        '
        Me.ckExcludeDone.Caption = resources.GetString("ckExcludeDone.Caption")
        Me.ckExcludeDone.Checked = True
        Me.ckExcludeDone.GroupIndex = 1
        Me.ckExcludeDone.Id = 31
        Me.ckExcludeDone.Name = resources.GetString("ckExcludeDone.Name")
        '
        'ckPrimaryNotDone
        '
        Me.ckPrimaryNotDone.Caption = resources.GetString("ckPrimaryNotDone.Caption")
        Me.ckPrimaryNotDone.GroupIndex = 1
        Me.ckPrimaryNotDone.Id = 36
        Me.ckPrimaryNotDone.Name = resources.GetString("ckPrimaryNotDone.Name")
        '
        'ckSecondaryNotDone
        '
        Me.ckSecondaryNotDone.Caption = resources.GetString("ckSecondaryNotDone.Caption")
        Me.ckSecondaryNotDone.GroupIndex = 1
        Me.ckSecondaryNotDone.Id = 37
        Me.ckSecondaryNotDone.Name = resources.GetString("ckSecondaryNotDone.Name")
        '
        'lbReceiver
        '
        Me.lbReceiver.AutoHeight = False
        Me.lbReceiver.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.lbReceiver.Columns.AddRange(New DevExpress.XtraEditors.Controls.LookUpColumnInfo() {New DevExpress.XtraEditors.Controls.LookUpColumnInfo(resources.GetString("lbReceiver.Columns"), resources.GetString("lbReceiver.Columns1"), 37, DevExpress.Utils.FormatType.None, "", True, DevExpress.Utils.HorzAlignment.Near), New DevExpress.XtraEditors.Controls.LookUpColumnInfo(resources.GetString("lbReceiver.Columns2"), resources.GetString("lbReceiver.Columns3"), 32, DevExpress.Utils.FormatType.None, "", True, DevExpress.Utils.HorzAlignment.Near)})
        Me.lbReceiver.DataSource = Me.ReceiverPickListBindingSource
        Me.lbReceiver.Name = resources.GetString("lbReceiver.Name")
        '
        'Appearance
        '
        Me.Appearance.BackColor = System.Drawing.Color.LightSteelBlue
        Me.Appearance.BackColor2 = System.Drawing.Color.LightBlue
        Me.Appearance.BorderColor = System.Drawing.Color.LightBlue
        Me.Appearance.Options.UseBackColor = True
        Me.Appearance.Options.UseBorderColor = True
        '
        'ClaimsEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.GridControl1)
        Me.Controls.Add(Me.barDockControlLeft)
        Me.Controls.Add(Me.barDockControlRight)
        Me.Controls.Add(Me.barDockControlBottom)
        Me.Controls.Add(Me.barDockControlTop)
        Me.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.Style3D
        Me.LookAndFeel.UseDefaultLookAndFeel = False
        Me.Name = resources.GetString("$this.Name")
        Me.Size = New System.Drawing.Size(740, 392)
        CType(Me.ServicesView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cbServiceEditStatus, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ImageCollection1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ClaimsBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.HistorysView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lbHistoryActivityType, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.HistoryActivityTypeBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.leHistRef, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EditsView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.leReference, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ckSend, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cbEditStatus, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lbProviderList, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ProviderPickListBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lbFacilityList, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FacilityPickListBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lbClaimStatusList, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ClaimStatusPickListBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lbBillingMethod, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BillingMethodPickListBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lbReceiverList, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReceiverPickListBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbGeneralText, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lbPoSList, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PoSPickListBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cbBillingMethod, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ImageCollection2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BarManager1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lbPriStatus, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lbSecStatus, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lbAllStatus, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lbReceiver, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
