Partial Class frmMenu
  Inherits FloatingHint.ContainerForm

  Private WithEvents pnlInfo As System.Windows.Forms.TableLayoutPanel
  Private WithEvents btnUserPicture As System.Windows.Forms.Button
  Private WithEvents btnUserSettings As System.Windows.Forms.Button

  Private WithEvents pnlDoubleClick As System.Windows.Forms.Panel

  Private WithEvents pnlLocation As System.Windows.Forms.FlowLayoutPanel
  Private WithEvents lblLocationRoot As System.Windows.Forms.Label
  Private WithEvents btnUndelete As System.Windows.Forms.Button
  Private WithEvents btnPlacingOK As System.Windows.Forms.Button
  Private WithEvents btnPlacingCancel As System.Windows.Forms.Button
  Private WithEvents pnlPlacing As System.Windows.Forms.TableLayoutPanel
  Private WithEvents pnlPlacingPreview As Splash.PreviewPanel
  Private WithEvents FlowLayoutPanel3 As System.Windows.Forms.FlowLayoutPanel
  Private WithEvents btnDefaultPicture As System.Windows.Forms.Button
  Private WithEvents dlgFolder As System.Windows.Forms.FolderBrowserDialog
  Private WithEvents lblFileInfo As System.Windows.Forms.Label
  Private WithEvents imlActivities As System.Windows.Forms.ImageList
  Private WithEvents lstActivities As System.Windows.Forms.ListView
  Private WithEvents btnConfigureStart As System.Windows.Forms.Button

  Private WithEvents pnlChooseStart As System.Windows.Forms.TableLayoutPanel
  Private WithEvents btnChooseStartConfirm As System.Windows.Forms.Button
  Private WithEvents lblStartDescribe As System.Windows.Forms.Label
  Friend WithEvents btnChooseStartCancel As System.Windows.Forms.Button

  Private WithEvents imlSections As System.Windows.Forms.ImageList

  Private WithEvents pnlContentTypes As Splash.SelectionPanel
  Friend WithEvents rdoFileSplash As System.Windows.Forms.RadioButton
  Private WithEvents rdoFileAll As System.Windows.Forms.RadioButton
  Private WithEvents iml16 As System.Windows.Forms.ImageList

  Private WithEvents pnlSoftware As System.Windows.Forms.TableLayoutPanel
  Private WithEvents btnSoftwareAdd As System.Windows.Forms.Button
  Private WithEvents lstSoftware As System.Windows.Forms.ListView
  Private WithEvents imlSoftware As System.Windows.Forms.ImageList
  Private WithEvents lblSoftwareWait As System.Windows.Forms.Label

  Friend WithEvents mnuTop As System.Windows.Forms.MenuStrip
  Private WithEvents mnuFile As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents mnuOpen As System.Windows.Forms.ToolStripMenuItem
  Private WithEvents mnuRecent As System.Windows.Forms.ToolStripMenuItem
  Private WithEvents muQuit As System.Windows.Forms.ToolStripMenuItem

  Friend WithEvents mnuOptions As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents mnuConfigUser As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents mnuSupport As System.Windows.Forms.ToolStripMenuItem
  Private WithEvents mnuSequence As System.Windows.Forms.ToolStripMenuItem
  Private WithEvents mnuEditMode As System.Windows.Forms.ToolStripMenuItem
  Private WithEvents ttMain As System.Windows.Forms.ToolTip
  Private WithEvents btnUserSettingsLeft As Splash.RoundButton
End Class
