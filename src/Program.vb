''' <summary>
''' Starts the program: the soft keyboard that the panel hands to its look-up box, then a window
''' holding the food table panel, whose clipboard menu puts the food on the clipboard.
''' </summary>
Module Program
    Sub Main()
        inpobject = New Microsoft.WindowsCE.Forms.InputPanel
        Application.Run(MainForm())
    End Sub

    Function MainForm() As Form
        Dim panel As New KR.USDAWeight
        AddHandler panel.doClipCopy, AddressOf Clipboard.SetText
        Dim form As New Form
        form.ClientSize = panel.Size
        form.Controls.Add(panel)
        Return form
    End Function
End Module
