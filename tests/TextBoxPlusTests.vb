Imports NutriScaleAtHand.KR

Public Class TextBoxPlusTests
    <Fact>
    Sub LockedBoxKeepsItsText()
        ' The unlocked box shows that the same message does insert text, so the unchanged text is
        ' due to Locked.
        Dim box As New TextBoxPlus, open As New TextBoxPlus
        box.Text = "Apple"
        box.Locked = True
        Dim wndProc = GetType(Control).GetMethod("WndProc", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        For Each typed In {box, open}
            ' A key typed into the box arrives as WM_CHAR.
            wndProc.Invoke(typed, New Object() {Message.Create(typed.Handle, &H102, New IntPtr(AscW("x"c)), IntPtr.Zero)})
        Next
        Assert.Equal("Apple", box.Text)
        Assert.Equal("x", open.Text)
    End Sub

    <Fact>
    Sub InputPanelIsEnabledWhileTheBoxHasTheFocus()
        ' Enabled starts out False, so the first assertion can only pass through OnGotFocus.
        Dim panel As New Microsoft.WindowsCE.Forms.InputPanel
        Dim box As New TextBoxPlus, other As New TextBoxPlus
        box.InputPanel = panel
        Using form As New Form
            form.Controls.Add(box)
            form.Controls.Add(other)
            ' The form must be shown for Focus to take effect.
            form.Show()
            box.Focus()
            ' DoEvents lets the focus messages be handled before the check.
            Application.DoEvents()
            Assert.True(panel.Enabled)
            ' Moving the focus raises LostFocus on the box; the other box has no InputPanel, so
            ' nothing turns it back on.
            other.Focus()
            Application.DoEvents()
            Assert.False(panel.Enabled)
        End Using
    End Sub
End Class
