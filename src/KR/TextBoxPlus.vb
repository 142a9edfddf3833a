Namespace KR
''' <summary>
''' TextBox whose text can be Locked against editing, and which enables the handheld's soft keyboard
''' (InputPanel) while it has the focus and disables it when the focus leaves.
''' </summary>
Public Class TextBoxPlus
    Inherits TextBox

    Public Property InputPanel() As Microsoft.WindowsCE.Forms.InputPanel

    Public Property Locked() As Boolean
        Get
            Return [ReadOnly]
        End Get
        Set(ByVal Value As Boolean)
            [ReadOnly] = Value
        End Set
    End Property

    Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
        MyBase.OnGotFocus(e)
        If InputPanel IsNot Nothing Then InputPanel.Enabled = True
    End Sub

    Protected Overrides Sub OnLostFocus(ByVal e As EventArgs)
        MyBase.OnLostFocus(e)
        If InputPanel IsNot Nothing Then InputPanel.Enabled = False
    End Sub
End Class
End Namespace
