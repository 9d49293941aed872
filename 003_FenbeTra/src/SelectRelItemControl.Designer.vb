Partial Class SelectRelItemControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents tltLinked As System.Windows.Forms.ToolTip
    Friend WithEvents dgrRelItems As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Friend WithEvents chkCheckOut As System.Windows.Forms.CheckBox
    Friend WithEvents FileDescription As FenbeTra.FileDescription

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(SelectRelItemControl))
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.tltLinked = New System.Windows.Forms.ToolTip(Me.components)
        Me.dgrRelItems = New C1.Win.C1TrueDBGrid.C1TrueDBGrid
        Me.FileDescription = New FenbeTra.FileDescription
        Me.chkCheckOut = New System.Windows.Forms.CheckBox
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        CType(Me.dgrRelItems, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ImageList1
        '
        Me.ImageList1.ImageSize = CType(resources.GetObject("ImageList1.ImageSize"), System.Drawing.Size)
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        '
        'dgrRelItems
        '
        Me.dgrRelItems.AccessibleDescription = resources.GetString("dgrRelItems.AccessibleDescription")
        Me.dgrRelItems.AccessibleName = resources.GetString("dgrRelItems.AccessibleName")
        Me.dgrRelItems.AllowAddNew = CType(resources.GetObject("dgrRelItems.AllowAddNew"), Boolean)
        Me.dgrRelItems.AllowArrows = CType(resources.GetObject("dgrRelItems.AllowArrows"), Boolean)
        Me.dgrRelItems.AllowColMove = CType(resources.GetObject("dgrRelItems.AllowColMove"), Boolean)
        Me.dgrRelItems.AllowColSelect = CType(resources.GetObject("dgrRelItems.AllowColSelect"), Boolean)
        Me.dgrRelItems.AllowDelete = CType(resources.GetObject("dgrRelItems.AllowDelete"), Boolean)
        Me.dgrRelItems.AllowDrag = CType(resources.GetObject("dgrRelItems.AllowDrag"), Boolean)
        Me.dgrRelItems.AllowFilter = CType(resources.GetObject("dgrRelItems.AllowFilter"), Boolean)
        Me.dgrRelItems.AllowHorizontalSplit = CType(resources.GetObject("dgrRelItems.AllowHorizontalSplit"), Boolean)
        Me.dgrRelItems.AllowRowSelect = CType(resources.GetObject("dgrRelItems.AllowRowSelect"), Boolean)
        Me.dgrRelItems.AllowRowSizing = C1.Win.C1TrueDBGrid.RowSizingEnum.None
        Me.dgrRelItems.AllowSort = CType(resources.GetObject("dgrRelItems.AllowSort"), Boolean)
        Me.dgrRelItems.AllowUpdate = CType(resources.GetObject("dgrRelItems.AllowUpdate"), Boolean)
        Me.dgrRelItems.AllowUpdateOnBlur = CType(resources.GetObject("dgrRelItems.AllowUpdateOnBlur"), Boolean)
        Me.dgrRelItems.AllowVerticalSplit = CType(resources.GetObject("dgrRelItems.AllowVerticalSplit"), Boolean)
        Me.dgrRelItems.AlternatingRows = CType(resources.GetObject("dgrRelItems.AlternatingRows"), Boolean)
        Me.dgrRelItems.Anchor = CType(resources.GetObject("dgrRelItems.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.dgrRelItems.BackColor = System.Drawing.Color.White
        Me.dgrRelItems.BackgroundImage = CType(resources.GetObject("dgrRelItems.BackgroundImage"), System.Drawing.Image)
        Me.dgrRelItems.BorderStyle = CType(resources.GetObject("dgrRelItems.BorderStyle"), System.Windows.Forms.BorderStyle)
        Me.dgrRelItems.Caption = resources.GetString("dgrRelItems.Caption")
        Me.dgrRelItems.CaptionHeight = CType(resources.GetObject("dgrRelItems.CaptionHeight"), Integer)
        Me.dgrRelItems.CellTipsDelay = CType(resources.GetObject("dgrRelItems.CellTipsDelay"), Integer)
        Me.dgrRelItems.CellTipsWidth = CType(resources.GetObject("dgrRelItems.CellTipsWidth"), Integer)
        Me.dgrRelItems.ChildGrid = CType(resources.GetObject("dgrRelItems.ChildGrid"), C1.Win.C1TrueDBGrid.C1TrueDBGrid)
        Me.dgrRelItems.CollapseColor = CType(resources.GetObject("dgrRelItems.CollapseColor"), System.Drawing.Color)
        Me.dgrRelItems.ColumnFooters = CType(resources.GetObject("dgrRelItems.ColumnFooters"), Boolean)
        Me.dgrRelItems.ColumnHeaders = CType(resources.GetObject("dgrRelItems.ColumnHeaders"), Boolean)
        Me.dgrRelItems.DefColWidth = CType(resources.GetObject("dgrRelItems.DefColWidth"), Integer)
        Me.dgrRelItems.DirectionAfterEnter = C1.Win.C1TrueDBGrid.DirectionAfterEnterEnum.MoveNone
        Me.dgrRelItems.Dock = CType(resources.GetObject("dgrRelItems.Dock"), System.Windows.Forms.DockStyle)
        Me.dgrRelItems.EditDropDown = CType(resources.GetObject("dgrRelItems.EditDropDown"), Boolean)
        Me.dgrRelItems.EmptyRows = CType(resources.GetObject("dgrRelItems.EmptyRows"), Boolean)
        Me.dgrRelItems.Enabled = CType(resources.GetObject("dgrRelItems.Enabled"), Boolean)
        Me.dgrRelItems.ExpandColor = CType(resources.GetObject("dgrRelItems.ExpandColor"), System.Drawing.Color)
        Me.dgrRelItems.ExposeCellMode = CType(resources.GetObject("dgrRelItems.ExposeCellMode"), C1.Win.C1TrueDBGrid.ExposeCellModeEnum)
        Me.dgrRelItems.ExtendRightColumn = CType(resources.GetObject("dgrRelItems.ExtendRightColumn"), Boolean)
        Me.dgrRelItems.FetchRowStyles = CType(resources.GetObject("dgrRelItems.FetchRowStyles"), Boolean)
        Me.dgrRelItems.FilterBar = CType(resources.GetObject("dgrRelItems.FilterBar"), Boolean)
        Me.dgrRelItems.FlatStyle = CType(resources.GetObject("dgrRelItems.FlatStyle"), C1.Win.C1TrueDBGrid.FlatModeEnum)
        Me.dgrRelItems.Font = CType(resources.GetObject("dgrRelItems.Font"), System.Drawing.Font)
        Me.dgrRelItems.GroupByAreaVisible = CType(resources.GetObject("dgrRelItems.GroupByAreaVisible"), Boolean)
        Me.dgrRelItems.GroupByCaption = resources.GetString("dgrRelItems.GroupByCaption")
        Me.dgrRelItems.Images.Add(CType(resources.GetObject("resource"), System.Drawing.Image))
        Me.dgrRelItems.Images.Add(CType(resources.GetObject("resource1"), System.Drawing.Image))
        Me.dgrRelItems.Images.Add(CType(resources.GetObject("resource2"), System.Drawing.Image))
        Me.dgrRelItems.Images.Add(CType(resources.GetObject("resource3"), System.Drawing.Image))
        Me.dgrRelItems.Images.Add(CType(resources.GetObject("resource4"), System.Drawing.Image))
        Me.dgrRelItems.Images.Add(CType(resources.GetObject("resource5"), System.Drawing.Image))
        Me.dgrRelItems.Images.Add(CType(resources.GetObject("resource6"), System.Drawing.Image))
        Me.dgrRelItems.ImeMode = CType(resources.GetObject("dgrRelItems.ImeMode"), System.Windows.Forms.ImeMode)
        Me.dgrRelItems.LinesPerRow = CType(resources.GetObject("dgrRelItems.LinesPerRow"), Integer)
        Me.dgrRelItems.Location = CType(resources.GetObject("dgrRelItems.Location"), System.Drawing.Point)
        Me.dgrRelItems.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.DottedCellBorder
        Me.dgrRelItems.Name = "dgrRelItems"
        Me.dgrRelItems.PictureAddnewRow = CType(resources.GetObject("dgrRelItems.PictureAddnewRow"), System.Drawing.Image)
        Me.dgrRelItems.PictureCurrentRow = CType(resources.GetObject("dgrRelItems.PictureCurrentRow"), System.Drawing.Image)
        Me.dgrRelItems.PictureFilterBar = CType(resources.GetObject("dgrRelItems.PictureFilterBar"), System.Drawing.Image)
        Me.dgrRelItems.PictureFooterRow = CType(resources.GetObject("dgrRelItems.PictureFooterRow"), System.Drawing.Image)
        Me.dgrRelItems.PictureHeaderRow = CType(resources.GetObject("dgrRelItems.PictureHeaderRow"), System.Drawing.Image)
        Me.dgrRelItems.PictureModifiedRow = CType(resources.GetObject("dgrRelItems.PictureModifiedRow"), System.Drawing.Image)
        Me.dgrRelItems.PictureStandardRow = CType(resources.GetObject("dgrRelItems.PictureStandardRow"), System.Drawing.Image)
        Me.dgrRelItems.PreviewInfo.AllowSizing = CType(resources.GetObject("dgrRelItems.PreviewInfo.AllowSizing"), Boolean)
        Me.dgrRelItems.PreviewInfo.Caption = resources.GetString("dgrRelItems.PreviewInfo.Caption")
        Me.dgrRelItems.PreviewInfo.Location = CType(resources.GetObject("dgrRelItems.PreviewInfo.Location"), System.Drawing.Point)
        Me.dgrRelItems.PreviewInfo.Size = CType(resources.GetObject("dgrRelItems.PreviewInfo.Size"), System.Drawing.Size)
        Me.dgrRelItems.PreviewInfo.ToolBars = CType(resources.GetObject("dgrRelItems.PreviewInfo.ToolBars"), Boolean)
        Me.dgrRelItems.PreviewInfo.UIStrings.Content = CType(resources.GetObject("dgrRelItems.PreviewInfo.UIStrings.Content"), System.String())
        Me.dgrRelItems.PreviewInfo.ZoomFactor = CType(resources.GetObject("dgrRelItems.PreviewInfo.ZoomFactor"), Double)
        Me.dgrRelItems.PrintInfo.MaxRowHeight = CType(resources.GetObject("dgrRelItems.PrintInfo.MaxRowHeight"), Integer)
        Me.dgrRelItems.PrintInfo.OwnerDrawPageFooter = CType(resources.GetObject("dgrRelItems.PrintInfo.OwnerDrawPageFooter"), Boolean)
        Me.dgrRelItems.PrintInfo.OwnerDrawPageHeader = CType(resources.GetObject("dgrRelItems.PrintInfo.OwnerDrawPageHeader"), Boolean)
        Me.dgrRelItems.PrintInfo.PageFooter = resources.GetString("dgrRelItems.PrintInfo.PageFooter")
        Me.dgrRelItems.PrintInfo.PageFooterHeight = CType(resources.GetObject("dgrRelItems.PrintInfo.PageFooterHeight"), Integer)
        Me.dgrRelItems.PrintInfo.PageHeader = resources.GetString("dgrRelItems.PrintInfo.PageHeader")
        Me.dgrRelItems.PrintInfo.PageHeaderHeight = CType(resources.GetObject("dgrRelItems.PrintInfo.PageHeaderHeight"), Integer)
        Me.dgrRelItems.PrintInfo.PrintHorizontalSplits = CType(resources.GetObject("dgrRelItems.PrintInfo.PrintHorizontalSplits"), Boolean)
        Me.dgrRelItems.PrintInfo.ProgressCaption = resources.GetString("dgrRelItems.PrintInfo.ProgressCaption")
        Me.dgrRelItems.PrintInfo.RepeatColumnFooters = CType(resources.GetObject("dgrRelItems.PrintInfo.RepeatColumnFooters"), Boolean)
        Me.dgrRelItems.PrintInfo.RepeatColumnHeaders = CType(resources.GetObject("dgrRelItems.PrintInfo.RepeatColumnHeaders"), Boolean)
        Me.dgrRelItems.PrintInfo.RepeatGridHeader = CType(resources.GetObject("dgrRelItems.PrintInfo.RepeatGridHeader"), Boolean)
        Me.dgrRelItems.PrintInfo.RepeatSplitHeaders = CType(resources.GetObject("dgrRelItems.PrintInfo.RepeatSplitHeaders"), Boolean)
        Me.dgrRelItems.PrintInfo.ShowOptionsDialog = CType(resources.GetObject("dgrRelItems.PrintInfo.ShowOptionsDialog"), Boolean)
        Me.dgrRelItems.PrintInfo.ShowProgressForm = CType(resources.GetObject("dgrRelItems.PrintInfo.ShowProgressForm"), Boolean)
        Me.dgrRelItems.PrintInfo.ShowSelection = CType(resources.GetObject("dgrRelItems.PrintInfo.ShowSelection"), Boolean)
        Me.dgrRelItems.PrintInfo.UseGridColors = CType(resources.GetObject("dgrRelItems.PrintInfo.UseGridColors"), Boolean)
        Me.dgrRelItems.RecordSelectors = CType(resources.GetObject("dgrRelItems.RecordSelectors"), Boolean)
        Me.dgrRelItems.RecordSelectorWidth = CType(resources.GetObject("dgrRelItems.RecordSelectorWidth"), Integer)
        Me.dgrRelItems.RightToLeft = CType(resources.GetObject("dgrRelItems.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.dgrRelItems.RowDivider.Color = CType(resources.GetObject("resource.Color"), System.Drawing.Color)
        Me.dgrRelItems.RowDivider.Style = CType(resources.GetObject("resource.Style"), C1.Win.C1TrueDBGrid.LineStyleEnum)
        Me.dgrRelItems.RowHeight = CType(resources.GetObject("dgrRelItems.RowHeight"), Integer)
        Me.dgrRelItems.RowSubDividerColor = CType(resources.GetObject("dgrRelItems.RowSubDividerColor"), System.Drawing.Color)
        Me.dgrRelItems.ScrollTips = CType(resources.GetObject("dgrRelItems.ScrollTips"), Boolean)
        Me.dgrRelItems.ScrollTrack = CType(resources.GetObject("dgrRelItems.ScrollTrack"), Boolean)
        Me.dgrRelItems.Size = CType(resources.GetObject("dgrRelItems.Size"), System.Drawing.Size)
        Me.dgrRelItems.SpringMode = CType(resources.GetObject("dgrRelItems.SpringMode"), Boolean)
        Me.dgrRelItems.TabAcrossSplits = CType(resources.GetObject("dgrRelItems.TabAcrossSplits"), Boolean)
        Me.dgrRelItems.TabAction = C1.Win.C1TrueDBGrid.TabActionEnum.ColumnNavigation
        Me.dgrRelItems.TabIndex = CType(resources.GetObject("dgrRelItems.TabIndex"), Integer)
        Me.dgrRelItems.Text = resources.GetString("dgrRelItems.Text")
        Me.tltLinked.SetToolTip(Me.dgrRelItems, resources.GetString("dgrRelItems.ToolTip"))
        Me.ToolTip1.SetToolTip(Me.dgrRelItems, resources.GetString("dgrRelItems.ToolTip1"))
        Me.dgrRelItems.ViewCaptionWidth = CType(resources.GetObject("dgrRelItems.ViewCaptionWidth"), Integer)
        Me.dgrRelItems.ViewColumnWidth = CType(resources.GetObject("dgrRelItems.ViewColumnWidth"), Integer)
        Me.dgrRelItems.Visible = CType(resources.GetObject("dgrRelItems.Visible"), Boolean)
        Me.dgrRelItems.WrapCellPointer = CType(resources.GetObject("dgrRelItems.WrapCellPointer"), Boolean)
        Me.dgrRelItems.PropBag = resources.GetString("dgrRelItems.PropBag")
        '
        'FileDescription
        '
        Me.FileDescription.AccessibleDescription = resources.GetString("FileDescription.AccessibleDescription")
        Me.FileDescription.AccessibleName = resources.GetString("FileDescription.AccessibleName")
        Me.FileDescription.Anchor = CType(resources.GetObject("FileDescription.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.FileDescription.AutoScroll = CType(resources.GetObject("FileDescription.AutoScroll"), Boolean)
        Me.FileDescription.AutoScrollMargin = CType(resources.GetObject("FileDescription.AutoScrollMargin"), System.Drawing.Size)
        Me.FileDescription.AutoScrollMinSize = CType(resources.GetObject("FileDescription.AutoScrollMinSize"), System.Drawing.Size)
        Me.FileDescription.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(243, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.FileDescription.BackgroundImage = CType(resources.GetObject("FileDescription.BackgroundImage"), System.Drawing.Image)
        Me.FileDescription.Dock = CType(resources.GetObject("FileDescription.Dock"), System.Windows.Forms.DockStyle)
        Me.FileDescription.Enabled = CType(resources.GetObject("FileDescription.Enabled"), Boolean)
        Me.FileDescription.Font = CType(resources.GetObject("FileDescription.Font"), System.Drawing.Font)
        Me.FileDescription.ImeMode = CType(resources.GetObject("FileDescription.ImeMode"), System.Windows.Forms.ImeMode)
        Me.FileDescription.Location = CType(resources.GetObject("FileDescription.Location"), System.Drawing.Point)
        Me.FileDescription.Name = "FileDescription"
        Me.FileDescription.RightToLeft = CType(resources.GetObject("FileDescription.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.FileDescription.Size = CType(resources.GetObject("FileDescription.Size"), System.Drawing.Size)
        Me.FileDescription.TabIndex = CType(resources.GetObject("FileDescription.TabIndex"), Integer)
        Me.tltLinked.SetToolTip(Me.FileDescription, resources.GetString("FileDescription.ToolTip"))
        Me.ToolTip1.SetToolTip(Me.FileDescription, resources.GetString("FileDescription.ToolTip1"))
        Me.FileDescription.Visible = CType(resources.GetObject("FileDescription.Visible"), Boolean)
        '
        'chkCheckOut
        '
        Me.chkCheckOut.AccessibleDescription = resources.GetString("chkCheckOut.AccessibleDescription")
        Me.chkCheckOut.AccessibleName = resources.GetString("chkCheckOut.AccessibleName")
        Me.chkCheckOut.Anchor = CType(resources.GetObject("chkCheckOut.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.chkCheckOut.Appearance = CType(resources.GetObject("chkCheckOut.Appearance"), System.Windows.Forms.Appearance)
        Me.chkCheckOut.BackgroundImage = CType(resources.GetObject("chkCheckOut.BackgroundImage"), System.Drawing.Image)
        Me.chkCheckOut.CheckAlign = CType(resources.GetObject("chkCheckOut.CheckAlign"), System.Drawing.ContentAlignment)
        Me.chkCheckOut.Dock = CType(resources.GetObject("chkCheckOut.Dock"), System.Windows.Forms.DockStyle)
        Me.chkCheckOut.Enabled = CType(resources.GetObject("chkCheckOut.Enabled"), Boolean)
        Me.chkCheckOut.FlatStyle = CType(resources.GetObject("chkCheckOut.FlatStyle"), System.Windows.Forms.FlatStyle)
        Me.chkCheckOut.Font = CType(resources.GetObject("chkCheckOut.Font"), System.Drawing.Font)
        Me.chkCheckOut.Image = CType(resources.GetObject("chkCheckOut.Image"), System.Drawing.Image)
        Me.chkCheckOut.ImageAlign = CType(resources.GetObject("chkCheckOut.ImageAlign"), System.Drawing.ContentAlignment)
        Me.chkCheckOut.ImageIndex = CType(resources.GetObject("chkCheckOut.ImageIndex"), Integer)
        Me.chkCheckOut.ImeMode = CType(resources.GetObject("chkCheckOut.ImeMode"), System.Windows.Forms.ImeMode)
        Me.chkCheckOut.Location = CType(resources.GetObject("chkCheckOut.Location"), System.Drawing.Point)
        Me.chkCheckOut.Name = "chkCheckOut"
        Me.chkCheckOut.RightToLeft = CType(resources.GetObject("chkCheckOut.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.chkCheckOut.Size = CType(resources.GetObject("chkCheckOut.Size"), System.Drawing.Size)
        Me.chkCheckOut.TabIndex = CType(resources.GetObject("chkCheckOut.TabIndex"), Integer)
        Me.chkCheckOut.Text = resources.GetString("chkCheckOut.Text")
        Me.chkCheckOut.TextAlign = CType(resources.GetObject("chkCheckOut.TextAlign"), System.Drawing.ContentAlignment)
        Me.tltLinked.SetToolTip(Me.chkCheckOut, resources.GetString("chkCheckOut.ToolTip"))
        Me.ToolTip1.SetToolTip(Me.chkCheckOut, resources.GetString("chkCheckOut.ToolTip1"))
        Me.chkCheckOut.Visible = CType(resources.GetObject("chkCheckOut.Visible"), Boolean)
        '
        'SelectRelItemControl
        '
        Me.AccessibleDescription = resources.GetString("$this.AccessibleDescription")
        Me.AccessibleName = resources.GetString("$this.AccessibleName")
        Me.AutoScroll = CType(resources.GetObject("$this.AutoScroll"), Boolean)
        Me.AutoScrollMargin = CType(resources.GetObject("$this.AutoScrollMargin"), System.Drawing.Size)
        Me.AutoScrollMinSize = CType(resources.GetObject("$this.AutoScrollMinSize"), System.Drawing.Size)
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(243, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.Controls.Add(Me.chkCheckOut)
        Me.Controls.Add(Me.FileDescription)
        Me.Controls.Add(Me.dgrRelItems)
        Me.Enabled = CType(resources.GetObject("$this.Enabled"), Boolean)
        Me.Font = CType(resources.GetObject("$this.Font"), System.Drawing.Font)
        Me.ImeMode = CType(resources.GetObject("$this.ImeMode"), System.Windows.Forms.ImeMode)
        Me.Location = CType(resources.GetObject("$this.Location"), System.Drawing.Point)
        Me.Name = "SelectRelItemControl"
        Me.RightToLeft = CType(resources.GetObject("$this.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.Size = CType(resources.GetObject("$this.Size"), System.Drawing.Size)
        Me.tltLinked.SetToolTip(Me, resources.GetString("$this.ToolTip"))
        Me.ToolTip1.SetToolTip(Me, resources.GetString("$this.ToolTip1"))
        CType(Me.dgrRelItems, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
