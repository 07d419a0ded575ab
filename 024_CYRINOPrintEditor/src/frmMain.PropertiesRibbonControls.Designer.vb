Partial Class frmMain
    Inherits DevComponents.DotNetBar.Office2007RibbonForm

    Friend WithEvents comboFontSize As DevComponents.DotNetBar.ComboBoxItem
    Friend WithEvents ItemContainer6 As DevComponents.DotNetBar.ItemContainer
    Friend WithEvents btnTextvAlign As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents btnvAlignT As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents btnvAlignM As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents btnvAlignB As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents bTextColor As DevComponents.DotNetBar.ColorPickerDropDown
    Friend WithEvents bPaste2 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents ItemContainer19 As DevComponents.DotNetBar.ItemContainer
    Friend WithEvents tDelete As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents ButtonItem34 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents btnImageScale As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents scaleContainer As DevComponents.DotNetBar.ItemContainer
    Friend WithEvents ItemContainer11 As DevComponents.DotNetBar.ItemContainer
    Friend WithEvents cmbScaleImageFrom As DevComponents.DotNetBar.ComboBoxItem
    Friend WithEvents lblScaleFrom2 As DevComponents.DotNetBar.LabelItem
    Friend WithEvents ItemContainer12 As DevComponents.DotNetBar.ItemContainer
    Friend WithEvents ButtonItem58 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents ItemContainer10 As DevComponents.DotNetBar.ItemContainer
    Friend WithEvents cmbScaleImageTo As DevComponents.DotNetBar.ComboBoxItem
    Friend WithEvents lblScaleTo2 As DevComponents.DotNetBar.LabelItem
    Friend WithEvents btnIllustrationViews As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents btnScaledIllustration As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents btnShowContours As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents btnShowLumLabels As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents btnShowTemplates As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents btnShowFilledSymbols As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents btnShowPhotomWebs As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents btnIllLayers As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents btnOutlines As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents btnShowCalcOutlines As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents btnShowMaskZones As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents btnShowStatOutlines As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents ButtonItem4 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents ItemContainer4 As DevComponents.DotNetBar.ItemContainer
    Friend WithEvents ItemContainer2 As DevComponents.DotNetBar.ItemContainer
    Friend WithEvents bLineColor As DevComponents.DotNetBar.ColorPickerDropDown
    Friend WithEvents bBackColor As DevComponents.DotNetBar.ColorPickerDropDown
    Friend WithEvents bLineWeight As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents ButtonItem2 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents ButtonItem3 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents ButtonItem59 As DevComponents.DotNetBar.ButtonItem
    Friend WithEvents ButtonItem60 As DevComponents.DotNetBar.ButtonItem
End Class
