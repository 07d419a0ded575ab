Imports System.Data.SqlClient
Imports CYRINO.VisualObjects
Imports CYRINO.Imaging
Imports System.ComponentModel
Imports CYRINO.CHelpers.FileHelper
Imports System.IO
Imports DevComponents.DotNetBar
Imports CYRINO.CHelpers
Imports CYRINO.CHelpers.MathHelper
Imports System.Security.Permissions
Imports CYRINO.DesignSurface
Imports DevComponents.Editors.ComboItem
Imports System.Xml.Serialization
Imports CYRINO.CHelpers.ConvHelper
Imports System.Net.Mail
Imports CYRINO.ErrorHandler
Imports CYRINO.ProductSelection
Imports System.Runtime.InteropServices
Imports CYRINO.DesignSurface.frmFontSelectDialog
Imports System.Threading

Partial Public Class frmMain
	Inherits DevComponents.DotNetBar.Office2007RibbonForm

	<System.Diagnostics.DebuggerStepThrough()>
	Private Sub InitializeComponentPart3()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
		Me.TableBar.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.btnColumns, Me.btnRows})
		Me.TableBar.TitleMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
		Me.TableBar.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
		'
		'btnColumns
		'
		Me.btnColumns.AutoCollapseOnClick = False
		Me.btnColumns.AutoExpandOnClick = True
		Me.btnColumns.Image = CType(resources.GetObject("btnColumns.Image"), System.Drawing.Image)
		Me.btnColumns.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top
		Me.btnColumns.Name = "btnColumns"
		Me.btnColumns.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.ButtonItem4})
		Me.btnColumns.Text = "Columns"
		'
		'ButtonItem4
		'
		Me.ButtonItem4.Name = "ButtonItem4"
		Me.ButtonItem4.Text = "ButtonItem11"
		'
		'btnRows
		'
		Me.btnRows.AutoExpandOnClick = True
		Me.btnRows.BeginGroup = True
		Me.btnRows.Image = CType(resources.GetObject("btnRows.Image"), System.Drawing.Image)
		Me.btnRows.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top
		Me.btnRows.Name = "btnRows"
		Me.btnRows.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.btnNewRow, Me.btnInsertRow, Me.btnRemoveRow, Me.btnExpandAllRows, Me.btnCollapseAll})
		Me.btnRows.Text = "Rows"
		'
		'btnNewRow
		'
		Me.btnNewRow.Command = Me.AppCommand
		Me.btnNewRow.CommandParameter = "addrow"
		Me.btnNewRow.GlobalName = "addrow"
		Me.btnNewRow.Name = "btnNewRow"
		Me.btnNewRow.Text = "Add Row"
		'
		'btnInsertRow
		'
		Me.btnInsertRow.Command = Me.AppCommand
		Me.btnInsertRow.CommandParameter = "insertrow"
		Me.btnInsertRow.GlobalName = "insertrow"
		Me.btnInsertRow.Name = "btnInsertRow"
		Me.btnInsertRow.Text = "Insert Row"
		'
		'btnRemoveRow
		'
		Me.btnRemoveRow.Command = Me.AppCommand
		Me.btnRemoveRow.CommandParameter = "removerow"
		Me.btnRemoveRow.GlobalName = "removerow"
		Me.btnRemoveRow.Name = "btnRemoveRow"
		Me.btnRemoveRow.Text = "Remove Row"
		'
		'btnExpandAllRows
		'
		Me.btnExpandAllRows.BeginGroup = True
		Me.btnExpandAllRows.Command = Me.AppCommand
		Me.btnExpandAllRows.CommandParameter = "expandall"
		Me.btnExpandAllRows.Name = "btnExpandAllRows"
		Me.btnExpandAllRows.Text = "&Expand all Rows"
		'
		'btnCollapseAll
		'
		Me.btnCollapseAll.Command = Me.AppCommand
		Me.btnCollapseAll.CommandParameter = "collapseall"
		Me.btnCollapseAll.Name = "btnCollapseAll"
		Me.btnCollapseAll.Text = "&Collapse all Rows"
		'
		'propGroupFormat
		'
		Me.propGroupFormat.AutoOverflowEnabled = False
		Me.propGroupFormat.BackgroundMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
		Me.propGroupFormat.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
		Me.propGroupFormat.ContainerControlProcessDialogKey = True
		Me.propGroupFormat.Dock = System.Windows.Forms.DockStyle.Left
		Me.propGroupFormat.DragDropSupport = True
		Me.propGroupFormat.Items.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.ItemContainer2, Me.btnTemplateSet, Me.btnAddImage, Me.btnViewCrop, Me.btnImageCrop, Me.bSendToFront, Me.bSendToBack, Me.bLockItem, Me.bProperties})
		Me.propGroupFormat.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F"
		Me.propGroupFormat.Location = New System.Drawing.Point(512, 0)
		Me.propGroupFormat.Name = "propGroupFormat"
		Me.propGroupFormat.Size = New System.Drawing.Size(538, 98)
		Me.propGroupFormat.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
		Me.propGroupFormat.TabIndex = 53
		Me.propGroupFormat.Text = "Format"
		Me.propGroupFormat.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
		Me.propGroupFormat.TitleStyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square
		'
		'ItemContainer2
		'
		Me.ItemContainer2.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
		Me.ItemContainer2.Name = "ItemContainer2"
		Me.ItemContainer2.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.bLineColor, Me.bLineWeight, Me.bBackColor})
		Me.ItemContainer2.TitleMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
		Me.ItemContainer2.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
		'
		'bLineColor
		'
		Me.bLineColor.AutoExpandOnClick = True
		Me.bLineColor.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
		Me.bLineColor.Image = CType(resources.GetObject("bLineColor.Image"), System.Drawing.Image)
		Me.bLineColor.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top
		Me.bLineColor.Name = "bLineColor"
		Me.bLineColor.SelectedColorImageRectangle = New System.Drawing.Rectangle(2, 29, 28, 2)
		Me.bLineColor.Text = "Line Color"
		'
		'bLineWeight
		'
		Me.bLineWeight.AutoExpandOnClick = True
		Me.bLineWeight.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
		Me.bLineWeight.Image = CType(resources.GetObject("bLineWeight.Image"), System.Drawing.Image)
		Me.bLineWeight.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top
		Me.bLineWeight.Name = "bLineWeight"
		Me.bLineWeight.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.ButtonItem2, Me.ButtonItem3, Me.ButtonItem59, Me.ButtonItem60, Me.ButtonItem61, Me.ButtonItem62, Me.ButtonItem63})
		Me.bLineWeight.Text = "Line Weight"
		'
		'ButtonItem2
		'
		Me.ButtonItem2.Command = Me.AppCommand
		Me.ButtonItem2.CommandParameter = "lineweight"
		Me.ButtonItem2.Image = CType(resources.GetObject("ButtonItem2.Image"), System.Drawing.Image)
		Me.ButtonItem2.Name = "ButtonItem2"
		Me.ButtonItem2.OptionGroup = "lineweight"
		Me.ButtonItem2.Tag = "0"
		Me.ButtonItem2.Text = "None"
		'
		'ButtonItem3
		'
		Me.ButtonItem3.Command = Me.AppCommand
		Me.ButtonItem3.CommandParameter = "lineweight"
		Me.ButtonItem3.Image = CType(resources.GetObject("ButtonItem3.Image"), System.Drawing.Image)
		Me.ButtonItem3.Name = "ButtonItem3"
		Me.ButtonItem3.OptionGroup = "lineweight"
		Me.ButtonItem3.Tag = "1"
		Me.ButtonItem3.Text = "Thin"
		'
		'ButtonItem59
		'
		Me.ButtonItem59.Command = Me.AppCommand
		Me.ButtonItem59.CommandParameter = "lineweight"
		Me.ButtonItem59.Image = CType(resources.GetObject("ButtonItem59.Image"), System.Drawing.Image)
		Me.ButtonItem59.Name = "ButtonItem59"
		Me.ButtonItem59.OptionGroup = "lineweight"
		Me.ButtonItem59.Tag = "2"
		Me.ButtonItem59.Text = "Thick"
		'
		'ButtonItem60
		'
		Me.ButtonItem60.Command = Me.AppCommand
		Me.ButtonItem60.CommandParameter = "lineweight"
		Me.ButtonItem60.Image = CType(resources.GetObject("ButtonItem60.Image"), System.Drawing.Image)
		Me.ButtonItem60.Name = "ButtonItem60"
		Me.ButtonItem60.OptionGroup = "lineweight"
		Me.ButtonItem60.Tag = "3"
		Me.ButtonItem60.Text = "Thicker"
		'
		'ButtonItem61
		'
		Me.ButtonItem61.Command = Me.AppCommand
		Me.ButtonItem61.CommandParameter = "lineweight"
		Me.ButtonItem61.Image = CType(resources.GetObject("ButtonItem61.Image"), System.Drawing.Image)
		Me.ButtonItem61.Name = "ButtonItem61"
		Me.ButtonItem61.OptionGroup = "lineweight"
		Me.ButtonItem61.Tag = "4"
		Me.ButtonItem61.Text = "Thicker 2"
		'
		'ButtonItem62
		'
		Me.ButtonItem62.Command = Me.AppCommand
		Me.ButtonItem62.CommandParameter = "lineweight"
		Me.ButtonItem62.Image = CType(resources.GetObject("ButtonItem62.Image"), System.Drawing.Image)
		Me.ButtonItem62.Name = "ButtonItem62"
		Me.ButtonItem62.OptionGroup = "lineweight"
		Me.ButtonItem62.Tag = "5"
		Me.ButtonItem62.Text = "Thicker 3"
		'
		'ButtonItem63
		'
		Me.ButtonItem63.Command = Me.AppCommand
		Me.ButtonItem63.CommandParameter = "lineweight"
		Me.ButtonItem63.Image = CType(resources.GetObject("ButtonItem63.Image"), System.Drawing.Image)
		Me.ButtonItem63.Name = "ButtonItem63"
		Me.ButtonItem63.OptionGroup = "lineweight"
		Me.ButtonItem63.Tag = "6"
		Me.ButtonItem63.Text = "Thickest"
		'
		'bBackColor
		'
		Me.bBackColor.AutoExpandOnClick = True
		Me.bBackColor.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
		Me.bBackColor.Image = CType(resources.GetObject("bBackColor.Image"), System.Drawing.Image)
		Me.bBackColor.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top
		Me.bBackColor.Name = "bBackColor"
		Me.bBackColor.SelectedColorImageRectangle = New System.Drawing.Rectangle(18, 28, 14, 4)
		Me.bBackColor.Text = "Fill Color"
		'
		'btnTemplateSet
		'
		Me.btnTemplateSet.AutoExpandOnClick = True
		Me.btnTemplateSet.BeginGroup = True
		Me.btnTemplateSet.CommandParameter = ""
		Me.btnTemplateSet.Image = CType(resources.GetObject("btnTemplateSet.Image"), System.Drawing.Image)
		Me.btnTemplateSet.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top
		Me.btnTemplateSet.Name = "btnTemplateSet"
		Me.btnTemplateSet.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.btnSaveOBJ2, Me.btnSaveOBJ1})
		Me.btnTemplateSet.Text = "Templates"
		Me.btnTemplateSet.Tooltip = "Save page item as..."
		'
		'btnSaveOBJ2
		'
		Me.btnSaveOBJ2.Command = Me.AppCommand
		Me.btnSaveOBJ2.CommandParameter = "setdefaultobject"
		Me.btnSaveOBJ2.GlobalName = "setdefaultobject"
		Me.btnSaveOBJ2.Name = "btnSaveOBJ2"
		Me.btnSaveOBJ2.Text = "Save as Default"
		Me.btnSaveOBJ2.Tooltip = "Save as your default item template"
		'
		'btnSaveOBJ1
		'
		Me.btnSaveOBJ1.BeginGroup = True
		Me.btnSaveOBJ1.Command = Me.AppCommand
		Me.btnSaveOBJ1.CommandParameter = "saveobject"
		Me.btnSaveOBJ1.Name = "btnSaveOBJ1"
		Me.btnSaveOBJ1.Text = "Save as User Template..."
		Me.btnSaveOBJ1.Tooltip = "Save to user template library"
		'
		'btnAddImage
		'
		Me.btnAddImage.AutoExpandOnClick = True
		Me.btnAddImage.CommandParameter = ""
		Me.btnAddImage.GlobalName = " "
		Me.btnAddImage.Image = CType(resources.GetObject("btnAddImage.Image"), System.Drawing.Image)
		Me.btnAddImage.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top
		Me.btnAddImage.Name = "btnAddImage"
		Me.btnAddImage.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.btnInsertImage, Me.btnModifyImage, Me.btnClearImage, Me.btnProductImages})
		Me.btnAddImage.Text = "Image"
		'
		'btnInsertImage
		'
		Me.btnInsertImage.Command = Me.AppCommand
		Me.btnInsertImage.CommandParameter = "insertimage"
		Me.btnInsertImage.GlobalName = "insertimage"
		Me.btnInsertImage.Name = "btnInsertImage"
		Me.btnInsertImage.Text = "&Insert"
		'
		'btnModifyImage
		'
		Me.btnModifyImage.Command = Me.AppCommand
		Me.btnModifyImage.CommandParameter = "modifyimage"
		Me.btnModifyImage.Name = "btnModifyImage"
		Me.btnModifyImage.Text = "&Modify"
		'
		'btnClearImage
		'
		Me.btnClearImage.Command = Me.AppCommand
		Me.btnClearImage.CommandParameter = "clearimage"
		Me.btnClearImage.GlobalName = "clearimage"
		Me.btnClearImage.Name = "btnClearImage"
		Me.btnClearImage.Text = "&Clear"
		'
		'btnProductImages
		'
		Me.btnProductImages.BeginGroup = True
		Me.btnProductImages.Command = Me.AppCommand
		Me.btnProductImages.CommandParameter = "updateproductimages"
		Me.btnProductImages.GlobalName = "updateproductimages"
		Me.btnProductImages.Name = "btnProductImages"
		Me.btnProductImages.Text = "&Product Images..."
		Me.btnProductImages.Visible = False
		'
		'btnViewCrop
		'
		Me.btnViewCrop.Command = Me.AppCommand
		Me.btnViewCrop.CommandParameter = "crop2"
		Me.btnViewCrop.GlobalItem = False
		Me.btnViewCrop.GlobalName = "CropView"
		Me.btnViewCrop.Image = CType(resources.GetObject("btnViewCrop.Image"), System.Drawing.Image)
		Me.btnViewCrop.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top
		Me.btnViewCrop.Name = "btnViewCrop"
		Me.btnViewCrop.NotificationMarkOffset = New System.Drawing.Point(1, 1)
		Me.btnViewCrop.Text = "Crop"
		Me.btnViewCrop.Tooltip = "Crop selected drawing"
		'
		'btnImageCrop
		'
		Me.btnImageCrop.AutoExpandOnClick = True
		Me.btnImageCrop.CommandParameter = ""
		Me.btnImageCrop.GlobalItem = False
		Me.btnImageCrop.GlobalName = "CropView"
		Me.btnImageCrop.Image = CType(resources.GetObject("btnImageCrop.Image"), System.Drawing.Image)
		Me.btnImageCrop.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top
		Me.btnImageCrop.Name = "btnImageCrop"
		Me.btnImageCrop.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.ButtonItem45, Me.btnImageCropRemove})
		Me.btnImageCrop.Text = "Crop"
		Me.btnImageCrop.Tooltip = "Crop selected image or view"
		'
		'ButtonItem45
		'
		Me.ButtonItem45.Command = Me.AppCommand
		Me.ButtonItem45.CommandParameter = "crop"
		Me.ButtonItem45.Name = "ButtonItem45"
		Me.ButtonItem45.Text = "&Crop"
		'
		'btnImageCropRemove
		'
		Me.btnImageCropRemove.Command = Me.AppCommand
		Me.btnImageCropRemove.CommandParameter = "removecrop"
		Me.btnImageCropRemove.Name = "btnImageCropRemove"
		Me.btnImageCropRemove.Text = "&Reset"
		'
		'bSendToFront
		'
		Me.bSendToFront.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
		Me.bSendToFront.Command = Me.AppCommand
		Me.bSendToFront.CommandParameter = "sendtofront"
		Me.bSendToFront.Image = CType(resources.GetObject("bSendToFront.Image"), System.Drawing.Image)
		Me.bSendToFront.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top
		Me.bSendToFront.Name = "bSendToFront"
		Me.bSendToFront.Text = "To Front"
		Me.bSendToFront.Tooltip = "Bring item to the front"
		'
		'bSendToBack
		'
		Me.bSendToBack.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
		Me.bSendToBack.Command = Me.AppCommand
		Me.bSendToBack.CommandParameter = "sendtoback"
		Me.bSendToBack.Image = CType(resources.GetObject("bSendToBack.Image"), System.Drawing.Image)
		Me.bSendToBack.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top
		Me.bSendToBack.Name = "bSendToBack"
		Me.bSendToBack.Text = "To Back"
		Me.bSendToBack.Tooltip = "Send item to the back"
		'
		'bLockItem
		'
		Me.bLockItem.Command = Me.AppCommand
		Me.bLockItem.CommandParameter = "itemlock"
		Me.bLockItem.Image = CType(resources.GetObject("bLockItem.Image"), System.Drawing.Image)
		Me.bLockItem.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top
		Me.bLockItem.Name = "bLockItem"
		Me.bLockItem.Text = "Lock"
		Me.bLockItem.Tooltip = "Lock page item position"
		'
		'bProperties
		'
		Me.bProperties.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
		Me.bProperties.Command = Me.AppCommand
		Me.bProperties.CommandParameter = "showprops"
		Me.bProperties.Image = CType(resources.GetObject("bProperties.Image"), System.Drawing.Image)
		Me.bProperties.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top
		Me.bProperties.Name = "bProperties"
		Me.bProperties.Text = "Properties"
		Me.bProperties.Visible = False
		'
		'groupText
		'
		Me.groupText.AutoOverflowEnabled = False
		Me.groupText.BackgroundMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
		Me.groupText.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
		Me.groupText.ContainerControlProcessDialogKey = True
		Me.groupText.Dock = System.Windows.Forms.DockStyle.Left
		Me.groupText.DragDropSupport = True
		Me.groupText.Items.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.ItemContainer23})
		Me.groupText.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F"
		Me.groupText.Location = New System.Drawing.Point(180, 0)
		Me.groupText.Name = "groupText"
		Me.groupText.Size = New System.Drawing.Size(332, 98)
		Me.groupText.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
		Me.groupText.TabIndex = 47
		Me.groupText.Text = "Text"
		Me.groupText.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
		Me.groupText.TitleStyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square
		Me.groupText.VerticalItemAlignment = DevComponents.DotNetBar.eVerticalItemsAlignment.Middle
		'
		'ItemContainer23
		'
		Me.ItemContainer23.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
		Me.ItemContainer23.ItemSpacing = 3
		Me.ItemContainer23.LayoutOrientation = DevComponents.DotNetBar.eOrientation.Vertical
		Me.ItemContainer23.Name = "ItemContainer23"
		Me.ItemContainer23.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.itemContainer3, Me.ItemContainer6})
		Me.ItemContainer23.TitleMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
		Me.ItemContainer23.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
		'
		'itemContainer3
		'
		Me.itemContainer3.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
		Me.itemContainer3.BeginGroup = True
		Me.itemContainer3.ItemSpacing = 0
		Me.itemContainer3.Name = "itemContainer3"
		Me.itemContainer3.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.comboFont, Me.comboFontSize})
		Me.itemContainer3.TitleMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
		Me.itemContainer3.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
		'
		'comboFont
		'
		Me.comboFont.ComboWidth = 257
		Me.comboFont.Command = Me.CommandFont
		Me.comboFont.DropDownHeight = 400
		Me.comboFont.DropDownWidth = 242
		Me.comboFont.FontCombo = True
		Me.comboFont.ItemHeight = 29
		Me.comboFont.Name = "comboFont"
		'
		'CommandFont
		'
		Me.CommandFont.Name = "CommandFont"
		'
		'comboFontSize
		'
		Me.comboFontSize.ComboWidth = 60
		Me.comboFontSize.DropDownHeight = 160
		Me.comboFontSize.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDown
		Me.comboFontSize.ItemHeight = 29
		Me.comboFontSize.Name = "comboFontSize"
		'
		'ItemContainer6
		'
		Me.ItemContainer6.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
		Me.ItemContainer6.BeginGroup = True
		Me.ItemContainer6.Name = "ItemContainer6"
		Me.ItemContainer6.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.btnBold, Me.btnItalic, Me.btnUnderline, Me.TextLeft, Me.TextCenter, Me.TextRight, Me.btnTextvAlign, Me.btnResetFonts, Me.bTextColor})
		Me.ItemContainer6.TitleMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
		Me.ItemContainer6.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
		'
		'btnBold
		'
		Me.btnBold.Command = Me.AppCommand
		Me.btnBold.CommandParameter = "setbold"
		Me.btnBold.Image = CType(resources.GetObject("btnBold.Image"), System.Drawing.Image)
		Me.btnBold.Name = "btnBold"
		Me.btnBold.Text = "Bold"
		'
		'btnItalic
		'
		Me.btnItalic.Command = Me.AppCommand
		Me.btnItalic.CommandParameter = "setitalic"
		Me.btnItalic.Image = CType(resources.GetObject("btnItalic.Image"), System.Drawing.Image)
		Me.btnItalic.Name = "btnItalic"
		Me.btnItalic.Text = "Italic"
		'
		'btnUnderline
		'
		Me.btnUnderline.Command = Me.AppCommand
		Me.btnUnderline.CommandParameter = "setunderline"
		Me.btnUnderline.Image = CType(resources.GetObject("btnUnderline.Image"), System.Drawing.Image)
		Me.btnUnderline.Name = "btnUnderline"
		Me.btnUnderline.Text = "Underline"
		'
		'TextLeft
		'
		Me.TextLeft.Command = Me.AppCommand
		Me.TextLeft.CommandParameter = "alignleft"
		Me.TextLeft.Image = CType(resources.GetObject("TextLeft.Image"), System.Drawing.Image)
		Me.TextLeft.Name = "TextLeft"
		Me.TextLeft.Text = "Align Left"
		'
		'TextCenter
		'
		Me.TextCenter.Command = Me.AppCommand
		Me.TextCenter.CommandParameter = "aligncenter"
		Me.TextCenter.Image = CType(resources.GetObject("TextCenter.Image"), System.Drawing.Image)
		Me.TextCenter.Name = "TextCenter"
		Me.TextCenter.Text = "Align Center"
		'
		'TextRight
		'
		Me.TextRight.Command = Me.AppCommand
		Me.TextRight.CommandParameter = "alignright"
		Me.TextRight.Image = CType(resources.GetObject("TextRight.Image"), System.Drawing.Image)
		Me.TextRight.Name = "TextRight"
		Me.TextRight.Text = "Align Right"
		'
		'btnTextvAlign
		'
		Me.btnTextvAlign.AutoExpandOnClick = True
		Me.btnTextvAlign.Image = CType(resources.GetObject("btnTextvAlign.Image"), System.Drawing.Image)
		Me.btnTextvAlign.Name = "btnTextvAlign"
		Me.btnTextvAlign.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.btnvAlignT, Me.btnvAlignM, Me.btnvAlignB})
		Me.btnTextvAlign.Text = "ButtonItem32"
		'
		'btnvAlignT
		'
		Me.btnvAlignT.Command = Me.AppCommand
		Me.btnvAlignT.CommandParameter = "valigntop"
		Me.btnvAlignT.Image = CType(resources.GetObject("btnvAlignT.Image"), System.Drawing.Image)
		Me.btnvAlignT.Name = "btnvAlignT"
		Me.btnvAlignT.OptionGroup = "textvalign"
		Me.btnvAlignT.Text = "&Top"
		'
		'btnvAlignM
		'
		Me.btnvAlignM.Command = Me.AppCommand
		Me.btnvAlignM.CommandParameter = "valignmiddle"
		Me.btnvAlignM.Image = CType(resources.GetObject("btnvAlignM.Image"), System.Drawing.Image)
		Me.btnvAlignM.Name = "btnvAlignM"
		Me.btnvAlignM.OptionGroup = "textvalign"
		Me.btnvAlignM.Text = "&Middle"
		'
		'btnvAlignB
		'
		Me.btnvAlignB.Command = Me.AppCommand
		Me.btnvAlignB.CommandParameter = "valignbottom"
		Me.btnvAlignB.Image = CType(resources.GetObject("btnvAlignB.Image"), System.Drawing.Image)
		Me.btnvAlignB.Name = "btnvAlignB"
		Me.btnvAlignB.OptionGroup = "textvalign"
		Me.btnvAlignB.Text = "&Bottom"
		'
		'btnResetFonts
		'
		Me.btnResetFonts.Command = Me.AppCommand
		Me.btnResetFonts.CommandParameter = "fontreset"
		Me.btnResetFonts.Image = CType(resources.GetObject("btnResetFonts.Image"), System.Drawing.Image)
		Me.btnResetFonts.Name = "btnResetFonts"
		Me.btnResetFonts.Tooltip = "Reset page fonts(PROMPTED)"
		'
		'bTextColor
		'
		Me.bTextColor.AutoExpandOnClick = True
		Me.bTextColor.Command = Me.AppColorCommand
		Me.bTextColor.CommandParameter = ""
		Me.bTextColor.Image = CType(resources.GetObject("bTextColor.Image"), System.Drawing.Image)
		Me.bTextColor.Name = "bTextColor"
		Me.bTextColor.SelectedColorImageRectangle = New System.Drawing.Rectangle(2, 16, 16, 4)
		Me.bTextColor.Text = "Text Color"
		'
		'AppColorCommand
		'
		Me.AppColorCommand.Name = "AppColorCommand"
		'
		'groupClipBoard2
		'
		Me.groupClipBoard2.AutoOverflowEnabled = True
		Me.groupClipBoard2.BackgroundMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
		Me.groupClipBoard2.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
		Me.groupClipBoard2.ContainerControlProcessDialogKey = True
		Me.groupClipBoard2.Dock = System.Windows.Forms.DockStyle.Left
		Me.groupClipBoard2.DragDropSupport = True
		Me.groupClipBoard2.Items.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.bPaste2, Me.ItemContainer19, Me.tDelete})
		Me.groupClipBoard2.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F"
		Me.groupClipBoard2.Location = New System.Drawing.Point(54, 0)
		Me.groupClipBoard2.Name = "groupClipBoard2"
		Me.groupClipBoard2.Size = New System.Drawing.Size(126, 98)
		Me.groupClipBoard2.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
		Me.groupClipBoard2.TabIndex = 45
		Me.groupClipBoard2.Text = "Edit"
		Me.groupClipBoard2.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
		Me.groupClipBoard2.TitleStyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square
		Me.groupClipBoard2.VerticalItemAlignment = DevComponents.DotNetBar.eVerticalItemsAlignment.Middle
		'
		'bPaste2
		'
		Me.bPaste2.Command = Me.AppCommand
		Me.bPaste2.CommandParameter = "paste"
		Me.bPaste2.GlobalName = "paste"
		Me.bPaste2.Image = CType(resources.GetObject("bPaste2.Image"), System.Drawing.Image)
		Me.bPaste2.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top
		Me.bPaste2.Name = "bPaste2"
		Me.bPaste2.Shortcuts.Add(DevComponents.DotNetBar.eShortcut.CtrlV)
		Me.bPaste2.Text = "&Paste"
		Me.bPaste2.Tooltip = "Paste page item(s)"
		'
		'ItemContainer19
		'
		Me.ItemContainer19.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
		Me.ItemContainer19.LayoutOrientation = DevComponents.DotNetBar.eOrientation.Vertical
		Me.ItemContainer19.Name = "ItemContainer19"
		Me.ItemContainer19.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.bCut2, Me.bCopy2})
		Me.ItemContainer19.TitleMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
		Me.ItemContainer19.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
		'
		'bCut2
		'
		Me.bCut2.Command = Me.AppCommand
		Me.bCut2.CommandParameter = "cut"
		Me.bCut2.Enabled = False
		Me.bCut2.GlobalName = "cut"
		Me.bCut2.Image = CType(resources.GetObject("bCut2.Image"), System.Drawing.Image)
		Me.bCut2.Name = "bCut2"
		Me.bCut2.Text = "Cut"
		Me.bCut2.Tooltip = "Cut page item(s)"
		'
		'bCopy2
		'
		Me.bCopy2.Command = Me.AppCommand
		Me.bCopy2.CommandParameter = "copy"
		Me.bCopy2.Enabled = False
		Me.bCopy2.GlobalName = "copy"
		Me.bCopy2.Image = CType(resources.GetObject("bCopy2.Image"), System.Drawing.Image)
		Me.bCopy2.Name = "bCopy2"
		Me.bCopy2.Text = "Copy"
		Me.bCopy2.Tooltip = "Copy page item(s)"
		'
		'tDelete
		'
		Me.tDelete.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
		Me.tDelete.Command = Me.AppCommand
		Me.tDelete.CommandParameter = "delete"
		Me.tDelete.Enabled = False
		Me.tDelete.GlobalName = "delete"
		Me.tDelete.Image = CType(resources.GetObject("tDelete.Image"), System.Drawing.Image)
		Me.tDelete.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top
		Me.tDelete.Name = "tDelete"
		Me.tDelete.Text = "&Delete"
		Me.tDelete.Tooltip = "Delete selected page item(s)"
		'
		'groupExport
		'
		Me.groupExport.AutoOverflowEnabled = True
		Me.groupExport.BackgroundMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
		Me.groupExport.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
		Me.groupExport.ContainerControlProcessDialogKey = True
		Me.groupExport.Dock = System.Windows.Forms.DockStyle.Left
		Me.groupExport.DragDropSupport = True
		Me.groupExport.Items.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.ButtonItem34})
		Me.groupExport.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F"
		Me.groupExport.Location = New System.Drawing.Point(3, 0)
		Me.groupExport.Name = "groupExport"
		Me.groupExport.Size = New System.Drawing.Size(51, 98)
		Me.groupExport.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
		Me.groupExport.TabIndex = 44
		Me.groupExport.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
		Me.groupExport.TitleStyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square
		Me.groupExport.VerticalItemAlignment = DevComponents.DotNetBar.eVerticalItemsAlignment.Middle
		'
		'ButtonItem34
		'
		Me.ButtonItem34.Command = Me.AppCommand
		Me.ButtonItem34.CommandParameter = "exporttable"
		Me.ButtonItem34.Image = CType(resources.GetObject("ButtonItem34.Image"), System.Drawing.Image)
		Me.ButtonItem34.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top
		Me.ButtonItem34.Name = "ButtonItem34"
		Me.ButtonItem34.Text = "Export"
		'
		'ButtonFile
		'
		Me.ButtonFile.AutoExpandOnClick = True
		Me.ButtonFile.BackstageTab = Me.SuperTabControl1
		Me.ButtonFile.ColorTable = DevComponents.DotNetBar.eButtonColor.Flat
		Me.ButtonFile.HotTrackingStyle = DevComponents.DotNetBar.eHotTrackingStyle.Image
		Me.ButtonFile.Image = CType(resources.GetObject("ButtonFile.Image"), System.Drawing.Image)
		Me.ButtonFile.ImageFixedSize = New System.Drawing.Size(16, 16)
		Me.ButtonFile.ImagePaddingHorizontal = 0
		Me.ButtonFile.ImagePaddingVertical = 1
		Me.ButtonFile.Name = "ButtonFile"
		Me.ButtonFile.ShowSubItems = False
		Me.ButtonFile.Text = "F&ile"
		'
		'SuperTabControl1
		'
		Me.SuperTabControl1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
					Or (System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)), System.Windows.Forms.AnchorStyles)
		Me.SuperTabControl1.BackColor = System.Drawing.Color.FromArgb(CType(CType(239, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(242, Byte), Integer))
		Me.SuperTabControl1.ControlBox.CloseBox.Name = ""
		Me.SuperTabControl1.ControlBox.MenuBox.Name = ""
		Me.SuperTabControl1.ControlBox.Name = ""
		Me.SuperTabControl1.ControlBox.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.SuperTabControl1.ControlBox.MenuBox, Me.SuperTabControl1.ControlBox.CloseBox})
		Me.SuperTabControl1.ControlBox.Visible = False
		Me.SuperTabControl1.Controls.Add(Me.SuperTabControlPanel2)
		Me.SuperTabControl1.Controls.Add(Me.SuperTabControlPanel3)
		Me.SuperTabControl1.Controls.Add(Me.SuperTabControlPanel1)
		Me.SuperTabControl1.Controls.Add(Me.SuperTabControlPanel4)
		Me.SuperTabControl1.ForeColor = System.Drawing.Color.Black
		Me.SuperTabControl1.ItemPadding.Left = 6
		Me.SuperTabControl1.ItemPadding.Right = 4
		Me.SuperTabControl1.ItemPadding.Top = 4
		Me.SuperTabControl1.Location = New System.Drawing.Point(1, 1)
		Me.SuperTabControl1.Name = "SuperTabControl1"
		Me.SuperTabControl1.ReorderTabsEnabled = False
		Me.SuperTabControl1.SelectedTabFont = New System.Drawing.Font("Segoe UI", 9.75!)
		Me.SuperTabControl1.SelectedTabIndex = 5
		Me.SuperTabControl1.Size = New System.Drawing.Size(1510, 1010)
		Me.SuperTabControl1.TabAlignment = DevComponents.DotNetBar.eTabStripAlignment.Left
		Me.SuperTabControl1.TabFont = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.SuperTabControl1.TabHorizontalSpacing = 16
		Me.SuperTabControl1.TabIndex = 196
		Me.SuperTabControl1.Tabs.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.ButtonItem5, Me.ButtonItem24, Me.btnOpenProject, Me.ButtonItem53, Me.SuperTabItem1, Me.ExportStage, Me.PrintStage, Me.HelpStage, Me.ButtonItem54, Me.ButtonItem55, Me.btnProjRefresh})
		Me.SuperTabControl1.TabStyle = DevComponents.DotNetBar.eSuperTabStyle.Office2010BackstageBlue
		Me.SuperTabControl1.TabVerticalSpacing = 8
		Me.SuperTabControl1.Visible = False
		'
		'SuperTabControlPanel2
		'
		Me.SuperTabControlPanel2.BackgroundImagePosition = DevComponents.DotNetBar.eStyleBackgroundImage.Tile
		Me.SuperTabControlPanel2.Controls.Add(Me.pnlExportPreview)
		Me.SuperTabControlPanel2.Controls.Add(Me.panelEx1)
		Me.SuperTabControlPanel2.Dock = System.Windows.Forms.DockStyle.Fill
		Me.SuperTabControlPanel2.Location = New System.Drawing.Point(236, 0)
		Me.SuperTabControlPanel2.Name = "SuperTabControlPanel2"
		Me.SuperTabControlPanel2.Size = New System.Drawing.Size(1274, 1010)
		Me.SuperTabControlPanel2.TabIndex = 2
		Me.SuperTabControlPanel2.TabItem = Me.ExportStage
		'
		'pnlExportPreview
		'
		Me.pnlExportPreview.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
					Or (System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)), System.Windows.Forms.AnchorStyles)
		Me.pnlExportPreview.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
		Me.pnlExportPreview.CanvasColor = System.Drawing.SystemColors.Control
		Me.pnlExportPreview.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
		Me.pnlExportPreview.DisabledBackColor = System.Drawing.Color.Empty
		Me.pnlExportPreview.Font = New System.Drawing.Font("Segoe UI", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.pnlExportPreview.Location = New System.Drawing.Point(481, 27)
		Me.pnlExportPreview.Name = "pnlExportPreview"
		Me.pnlExportPreview.Size = New System.Drawing.Size(783, 970)
		Me.pnlExportPreview.Style.Alignment = System.Drawing.StringAlignment.Center
		Me.pnlExportPreview.Style.BackColor1.Color = System.Drawing.Color.Transparent
		Me.pnlExportPreview.Style.BackgroundImagePosition = DevComponents.DotNetBar.eBackgroundImagePosition.Tile
		Me.pnlExportPreview.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine
		Me.pnlExportPreview.Style.BorderColor.Color = System.Drawing.Color.Silver
		Me.pnlExportPreview.Style.BorderSide = DevComponents.DotNetBar.eBorderSide.Left
		Me.pnlExportPreview.Style.ForeColor.Color = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(122, Byte), Integer), CType(CType(204, Byte), Integer))
		Me.pnlExportPreview.Style.GradientAngle = 90
		Me.pnlExportPreview.TabIndex = 112
		Me.pnlExportPreview.Text = "Creating preview..."
		'
		'panelEx1
		'
		Me.panelEx1.CanvasColor = System.Drawing.SystemColors.Control
		Me.panelEx1.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
		Me.panelEx1.Controls.Add(Me.recentDocsItemPane)
		Me.panelEx1.Controls.Add(Me.labelX1)
		Me.panelEx1.DisabledBackColor = System.Drawing.Color.Empty
		Me.panelEx1.Dock = System.Windows.Forms.DockStyle.Left
		Me.panelEx1.Location = New System.Drawing.Point(0, 0)
		Me.panelEx1.Name = "panelEx1"
		Me.panelEx1.Padding = New System.Windows.Forms.Padding(12)
		Me.panelEx1.Size = New System.Drawing.Size(486, 1010)
		Me.panelEx1.Style.Alignment = System.Drawing.StringAlignment.Center
		Me.panelEx1.Style.BackColor1.Color = System.Drawing.Color.Transparent
		Me.panelEx1.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine
		Me.panelEx1.Style.BorderSide = DevComponents.DotNetBar.eBorderSide.Right
		Me.panelEx1.Style.GradientAngle = 90
		Me.panelEx1.TabIndex = 1
		Me.panelEx1.Text = "panelEx1"
		'
		'recentDocsItemPane
		'
		Me.recentDocsItemPane.AutoScroll = True
		Me.recentDocsItemPane.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
		Me.recentDocsItemPane.ContainerControlProcessDialogKey = True
		Me.recentDocsItemPane.Controls.Add(Me.itemPanelExportLayers)
		Me.recentDocsItemPane.Controls.Add(Me.LabelX2)
		Me.recentDocsItemPane.Controls.Add(Me.chkOpenExportFile)
		Me.recentDocsItemPane.Controls.Add(Me.lblExportStatus)
		Me.recentDocsItemPane.Controls.Add(Me.circleExport)
		Me.recentDocsItemPane.Controls.Add(Me.cmbExportType)
		Me.recentDocsItemPane.Controls.Add(Me.btnExportNow)
		Me.recentDocsItemPane.Controls.Add(Me.btnExportFileName)
		Me.recentDocsItemPane.Controls.Add(Me.txtExportFileName)
		Me.recentDocsItemPane.Dock = System.Windows.Forms.DockStyle.Fill
		Me.recentDocsItemPane.DragDropSupport = True
		Me.recentDocsItemPane.LayoutOrientation = DevComponents.DotNetBar.eOrientation.Vertical
		Me.recentDocsItemPane.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F"
		Me.recentDocsItemPane.Location = New System.Drawing.Point(12, 35)
		Me.recentDocsItemPane.Name = "recentDocsItemPane"
		Me.recentDocsItemPane.ReserveLeftSpace = False
		Me.recentDocsItemPane.Size = New System.Drawing.Size(462, 963)
		Me.recentDocsItemPane.TabIndex = 1
		'
		'itemPanelExportLayers
		'
		Me.itemPanelExportLayers.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
					Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.itemPanelExportLayers.BackColor = System.Drawing.SystemColors.Control
		Me.itemPanelExportLayers.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.itemPanelExportLayers.HideSelection = False
		Me.itemPanelExportLayers.Location = New System.Drawing.Point(-1, 291)
		Me.itemPanelExportLayers.Name = "itemPanelExportLayers"
		Me.itemPanelExportLayers.Size = New System.Drawing.Size(464, 671)
		Me.itemPanelExportLayers.TabIndex = 208
		Me.itemPanelExportLayers.UseCompatibleStateImageBehavior = False
		'
		'LabelX2
		'
		Me.LabelX2.BackgroundStyle.BorderBottom = DevComponents.DotNetBar.eStyleBorderType.Solid
		Me.LabelX2.BackgroundStyle.BorderBottomColor = System.Drawing.Color.Gray
		Me.LabelX2.BackgroundStyle.BorderBottomWidth = 1
		Me.LabelX2.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
		Me.LabelX2.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.LabelX2.ForeColor = System.Drawing.Color.DimGray
		Me.LabelX2.Location = New System.Drawing.Point(-1, 257)
		Me.LabelX2.Name = "LabelX2"
		Me.LabelX2.Size = New System.Drawing.Size(470, 23)
		Me.LabelX2.TabIndex = 207
		Me.LabelX2.Text = "Select Layers"
		'
		'chkOpenExportFile
		'
		Me.chkOpenExportFile.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
		Me.chkOpenExportFile.Checked = True
		Me.chkOpenExportFile.CheckState = System.Windows.Forms.CheckState.Checked
		Me.chkOpenExportFile.CheckValue = "Y"
		Me.chkOpenExportFile.Location = New System.Drawing.Point(5, 86)
		Me.chkOpenExportFile.Name = "chkOpenExportFile"
		Me.chkOpenExportFile.Size = New System.Drawing.Size(254, 23)
		Me.chkOpenExportFile.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
		Me.chkOpenExportFile.TabIndex = 206
		Me.chkOpenExportFile.Text = "Open file when complete"
		'
		'lblExportStatus
		'
		Me.lblExportStatus.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.lblExportStatus.BackColor = System.Drawing.Color.Transparent
		Me.lblExportStatus.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
		Me.lblExportStatus.Location = New System.Drawing.Point(162, 174)
		Me.lblExportStatus.Name = "lblExportStatus"
		Me.lblExportStatus.Size = New System.Drawing.Size(283, 66)
		Me.lblExportStatus.TabIndex = 203
		Me.lblExportStatus.Text = "status..."
		Me.lblExportStatus.TextLineAlignment = System.Drawing.StringAlignment.Near
		'
		'circleExport
		'
		Me.circleExport.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
		Me.circleExport.Location = New System.Drawing.Point(119, 170)
		Me.circleExport.Name = "circleExport"
		Me.circleExport.ProgressBarType = DevComponents.DotNetBar.eCircularProgressType.Donut
		Me.circleExport.ProgressColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(122, Byte), Integer), CType(CType(204, Byte), Integer))
		Me.circleExport.Size = New System.Drawing.Size(46, 23)
		Me.circleExport.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
		Me.circleExport.TabIndex = 205
		'
		'cmbExportType
		'
		Me.cmbExportType.DisplayMember = "Text"
		Me.cmbExportType.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
		Me.cmbExportType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cmbExportType.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.cmbExportType.ForeColor = System.Drawing.Color.Black
		Me.cmbExportType.FormattingEnabled = True
		Me.cmbExportType.ItemHeight = 29
		Me.cmbExportType.Location = New System.Drawing.Point(2, 50)
		Me.cmbExportType.Name = "cmbExportType"
		Me.cmbExportType.Size = New System.Drawing.Size(205, 35)
		Me.cmbExportType.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
		Me.cmbExportType.TabIndex = 204
		'
		'btnExportNow
		'
		Me.btnExportNow.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
		Me.btnExportNow.ColorTable = DevComponents.DotNetBar.eButtonColor.Magenta
		Me.btnExportNow.Image = CType(resources.GetObject("btnExportNow.Image"), System.Drawing.Image)
		Me.btnExportNow.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top
		Me.btnExportNow.Location = New System.Drawing.Point(4, 131)
		Me.btnExportNow.Name = "btnExportNow"
		Me.btnExportNow.Size = New System.Drawing.Size(109, 101)
		Me.btnExportNow.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
		Me.btnExportNow.TabIndex = 199
		Me.btnExportNow.Text = "Export"
		'
		'btnExportFileName
		'
		Me.btnExportFileName.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
		Me.btnExportFileName.Location = New System.Drawing.Point(384, 10)
		Me.btnExportFileName.Name = "btnExportFileName"
		Me.btnExportFileName.Size = New System.Drawing.Size(76, 22)
		Me.btnExportFileName.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2010
		Me.btnExportFileName.TabIndex = 200
		Me.btnExportFileName.Text = "Select..."
		'
		'txtExportFileName
		'
		Me.txtExportFileName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.txtExportFileName.BackColor = System.Drawing.Color.White
		Me.txtExportFileName.Border.Class = "TextBoxBorder"
		Me.txtExportFileName.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square
		Me.txtExportFileName.DisabledBackColor = System.Drawing.Color.White
		Me.txtExportFileName.ForeColor = System.Drawing.Color.Black
		Me.txtExportFileName.Location = New System.Drawing.Point(2, 10)
		Me.txtExportFileName.Name = "txtExportFileName"
		Me.txtExportFileName.PreventEnterBeep = True
		Me.txtExportFileName.Size = New System.Drawing.Size(376, 34)
		Me.txtExportFileName.TabIndex = 201
		'
		'labelX1
		'
		Me.labelX1.BackgroundStyle.BorderBottom = DevComponents.DotNetBar.eStyleBorderType.Solid
		Me.labelX1.BackgroundStyle.BorderBottomColor = System.Drawing.Color.Gray
		Me.labelX1.BackgroundStyle.BorderBottomWidth = 1
		Me.labelX1.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
		Me.labelX1.Dock = System.Windows.Forms.DockStyle.Top
		Me.labelX1.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.labelX1.ForeColor = System.Drawing.Color.DimGray
		Me.labelX1.Location = New System.Drawing.Point(12, 12)
		Me.labelX1.Name = "labelX1"
		Me.labelX1.Size = New System.Drawing.Size(462, 23)
		Me.labelX1.TabIndex = 0
		Me.labelX1.Text = "Export"
		'
		'ExportStage
		'
		Me.ExportStage.AttachedControl = Me.SuperTabControlPanel2
		Me.ExportStage.CommandParameter = " "
		Me.ExportStage.GlobalItem = False
		Me.ExportStage.KeyTips = "E"
		Me.ExportStage.Name = "ExportStage"
		Me.ExportStage.Text = "Export"
		'
		'SuperTabControlPanel3
		'
		Me.SuperTabControlPanel3.BackgroundImagePosition = DevComponents.DotNetBar.eStyleBackgroundImage.Tile
		Me.SuperTabControlPanel3.Controls.Add(Me.ProgressBarX1)
		Me.SuperTabControlPanel3.Controls.Add(Me.pnlPrintPreview)
		Me.SuperTabControlPanel3.Controls.Add(Me.chkPrintSelectAll)
		Me.SuperTabControlPanel3.Controls.Add(Me.listPrintPages)
		Me.SuperTabControlPanel3.Controls.Add(Me.LabelX3)
		Me.SuperTabControlPanel3.Controls.Add(Me.linkPrintUpdateLayout)
		Me.SuperTabControlPanel3.Controls.Add(Me.labelX5)
		Me.SuperTabControlPanel3.Controls.Add(Me.numPrintCopies)
		Me.SuperTabControlPanel3.Controls.Add(Me.labelX4)
		Me.SuperTabControlPanel3.Controls.Add(Me.btnPrintNow)
		Me.SuperTabControlPanel3.Dock = System.Windows.Forms.DockStyle.Fill
		Me.SuperTabControlPanel3.Location = New System.Drawing.Point(236, 0)
		Me.SuperTabControlPanel3.Name = "SuperTabControlPanel3"
		Me.SuperTabControlPanel3.Size = New System.Drawing.Size(1274, 1010)
		Me.SuperTabControlPanel3.TabIndex = 3
		Me.SuperTabControlPanel3.TabItem = Me.PrintStage
		Me.SuperTabControlPanel3.Visible = False
		'
		'ProgressBarX1
		'
		Me.ProgressBarX1.BackColor = System.Drawing.Color.Silver
		Me.ProgressBarX1.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
		Me.ProgressBarX1.Location = New System.Drawing.Point(24, 192)
		Me.ProgressBarX1.Name = "ProgressBarX1"
	End Sub
End Class
