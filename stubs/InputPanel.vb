' Stand-in for the handheld's soft keyboard (Microsoft.WindowsCE.Forms.InputPanel), a device part
' that no package serves. It only keeps the Enabled state that the program sets; nothing is shown.
Namespace Microsoft.WindowsCE.Forms
    Public Class InputPanel
        Public Property Enabled As Boolean
    End Class
End Namespace
