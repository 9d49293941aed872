Partial Class frmSaveFile
    Inherits System.Windows.Forms.Form

    Friend WithEvents rdbNoMerge As System.Windows.Forms.RadioButton
    Friend WithEvents rdbMerge As System.Windows.Forms.RadioButton
    Friend WithEvents cmbTemplates As System.Windows.Forms.ComboBox
    Friend WithEvents pnlStepTypeSelect As System.Windows.Forms.Panel
    Friend WithEvents lblSelectType As System.Windows.Forms.Label
    Friend WithEvents rdbNewItem As System.Windows.Forms.RadioButton
    Friend WithEvents rdbSelectItem As System.Windows.Forms.RadioButton
    Friend WithEvents pnlStepSelectItem As System.Windows.Forms.Panel
    Friend WithEvents lblSelectDocument As System.Windows.Forms.Label
    Friend WithEvents pnlSaveItem As System.Windows.Forms.Panel
    Friend WithEvents lblFilterIntro As System.Windows.Forms.Label
    Friend WithEvents pnlStepFilter As System.Windows.Forms.Panel
    Friend WithEvents oSelectRelItem As FenbeTra.SelectRelItemControl
    Friend WithEvents oSelectLinkDocs As FenbeTra.SelectRelItemControl
    Friend WithEvents tvBooks As System.Windows.Forms.TreeView
    Friend WithEvents ilsTree As System.Windows.Forms.ImageList
    Friend WithEvents Form As FenbeTra.FormControl
    Friend WithEvents lstFormCombo As System.Windows.Forms.ListBox
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents lblSubTitle As System.Windows.Forms.Label
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents rdbNewItems As System.Windows.Forms.RadioButton
    Friend WithEvents DeleteMailCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents pnlAttachments As System.Windows.Forms.Panel
    Friend WithEvents pnlLinkType As System.Windows.Forms.Panel
    Friend WithEvents lblEnvironment As System.Windows.Forms.Label
    Friend WithEvents cmbEnvironments As System.Windows.Forms.ComboBox
    Friend WithEvents HierarchicalBookSelector As FenbeTra.HierarchicalBookSelector
End Class
