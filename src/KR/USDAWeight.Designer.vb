Namespace KR
Partial Public Class USDAWeight
    Inherits System.Windows.Forms.Panel

    Friend WithEvents RecordScroll As System.Windows.Forms.VScrollBar
    Friend WithEvents NumSelector As NutriScaleAtHand.KR.NumSelect
    Friend WithEvents ClickerBox As NutriScaleAtHand.KR.ClickBox
    Friend WithEvents Desc As NutriScaleAtHand.KR.TextBoxPlus
    Friend WithEvents LookUp As NutriScaleAtHand.KR.TextBoxPlus

    Friend WithEvents MainLabel As System.Windows.Forms.Label
    Friend WithEvents USDADetail As System.Windows.Forms.ListView
    Friend WithEvents USDARecords As System.Windows.Forms.ListView

    Friend WithEvents ip1 As Microsoft.WindowsCE.Forms.InputPanel
    Friend WithEvents MainIcon As System.Windows.Forms.PictureBox
    Friend WithEvents HelpIcon As System.Windows.Forms.PictureBox

    Friend WithEvents PopMenu As System.Windows.Forms.ContextMenu
    Friend WithEvents ShopMenu As System.Windows.Forms.MenuItem
    Friend WithEvents ClipCopyMenu As System.Windows.Forms.MenuItem
    Friend WithEvents sep1 As System.Windows.Forms.MenuItem

End Class
End Namespace
