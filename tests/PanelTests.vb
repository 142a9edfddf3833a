Imports NutriScaleAtHand.KR

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The food table panel as the start builds it, over the shipped nmsup2.dll, in a new window for
''' each test. Each window is closed after its test, and the next one opens the table again.
''' </summary>
Public Class PanelTests
    Implements IDisposable

    ''' <summary>
    ''' Each test gets a window built by the same MainForm the start uses, so the clipboard handler
    ''' is wired as in the program.
    ''' </summary>
    Private ReadOnly Window As Form = MainForm()
    ''' <summary>
    ''' The panel is the only control MainForm adds, so it sits at index 0.
    ''' </summary>
    Private ReadOnly Panel As USDAWeight = CType(Window.Controls(0), USDAWeight)

    Public Sub New()
        ' Showing the window creates the handles that BeginInvoke in Tap and focus changes need.
        Window.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Window.Dispose()
    End Sub

    Private Shared Sub Raise(ByVal target As Control, ByVal name As String, ByVal e As MouseEventArgs)
        ' The OnMouse methods are protected, so they are called through reflection, and the
        ' target's own overrides run as for a real event.
        GetType(Control).GetMethod(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(target, New Object() {e})
    End Sub

    ' A tap: NumSelect repeats its step until the mouse-up arrives through DoEvents.
    Private Shared Sub Tap(ByVal target As Control, ByVal x As Integer, Optional ByVal y As Integer = 3)
        Dim e As New MouseEventArgs(MouseButtons.Left, 1, x, y, 0)
        ' The mouse-up is queued before the mouse-down runs, so NumSelect's repeating loop can
        ' pump it and stop.
        target.BeginInvoke(New Action(Sub() Raise(target, "OnMouseUp", e)))
        Raise(target, "OnMouseDown", e)
        ' This drains the queued mouse-up if the mouse-down handler left it unprocessed, so it
        ' does not leak into the next tap.
        Application.DoEvents()
    End Sub

    Private Function Detail() As String()
        ' Compares the displayed text of the first seven subitems in the detail row.
        Return Panel.USDADetail.Items(0).SubItems.Cast(Of ListViewItem.ListViewSubItem).Take(7).Select(Function(s) s.Text).ToArray()
    End Function

    <Fact>
    Sub ListShowsTheFirstNineFoods()
        Assert.Equal("Almonds,raw", Panel.USDARecords.Items(0).Text)
        Assert.Equal("Cheese,cheddar", Panel.USDARecords.Items(8).Text)
    End Sub

    <Fact>
    Sub ScrollBarRedrawsTheRowsFromItsRecord()
        ' Setting Value alone redraws the rows, with no scroll event raised by hand.
        Panel.RecordScroll.Value = 5
        Assert.Equal("Bread,whole-wheat,commercially prepared", Panel.USDARecords.Items(0).Text)
        Assert.Equal("Oats,regular and quick,not fortified,dry", Panel.USDARecords.Items(8).Text)
        Panel.RecordScroll.Value = 15
        Assert.Equal("Yogurt,plain,whole milk", Panel.USDARecords.Items(6).Text)
        ' Near the end of the table, rows with no food are blank rather than left over from the
        ' last draw.
        Assert.Equal("", Panel.USDARecords.Items(7).Text)
    End Sub

    <Fact>
    Sub SelectedFoodShowsItsDescriptionAndValues()
        Panel.USDARecords.Items(5).Selected = True
        Assert.Equal("Broccoli, raw", Panel.Desc.Text)
        ' The values appear in the forms cvtdisplay gives: one decimal below 10, and two decimals
        ' with no leading zero below 1.
        Assert.Equal(New String() {"9.6", ".1", "0", "9.4", "1.9", ".74", ".8"}, Detail())
    End Sub

    <Fact>
    Sub NumSelectSetsTheAmount()
        Panel.USDARecords.Items(2).Selected = True
        Tap(Panel.NumSelector, 110)
        Assert.Equal("2", Panel.ClickerBox.Text)
        ' The amount drives both ClickerBox and the first detail value.
        Assert.Equal("50", Detail()(0))
        Tap(Panel.NumSelector, 5)
        Tap(Panel.NumSelector, 60)
        Assert.Equal(6.0F, Panel.NumSelector.Value)
        Tap(Panel.NumSelector, 14)
        Tap(Panel.NumSelector, 125, 2)
        Assert.Equal(1.1F, Panel.NumSelector.Value)
        ' At the same x, a tap at y=12 moves the value differently from the tap at y=2.
        Tap(Panel.NumSelector, 125, 12)
        Assert.Equal(1.0F, Panel.NumSelector.Value)
        ' Dragging the thumb 41 px of its 82 px travel sets half of 100.
        Raise(Panel.NumSelector, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 15, 3, 0))
        Raise(Panel.NumSelector, "OnMouseMove", New MouseEventArgs(MouseButtons.Left, 0, 56, 3, 0))
        Raise(Panel.NumSelector, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, 56, 3, 0))
        Assert.Equal(51.0F, Panel.NumSelector.Value)
        ' Sized through Width, as a designer or docking does, it takes the same 82 px of travel.
        Using sized As New NumSelect With {.Width = 130}
            Raise(sized, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 15, 3, 0))
            Raise(sized, "OnMouseMove", New MouseEventArgs(MouseButtons.Left, 0, 56, 3, 0))
            Assert.Equal(51.0F, sized.Value)
        End Using
    End Sub

    <Fact>
    Sub ClickBoxTogglesOuncesAndGrams()
        Panel.USDARecords.Items(2).Selected = True
        ' Setting Value directly also recomputes the detail row.
        Panel.NumSelector.Value = 100
        Tap(Panel.ClickerBox, 50)
        Assert.Equal("89", Detail()(0))
        Assert.Equal("100 g", Panel.FoodSel.Port)
        Tap(Panel.ClickerBox, 50)
        ' Back in ounces, the same 100 gives 2523, which is 89 × 28.35.
        Assert.Equal("2523", Detail()(0))
    End Sub

    <Fact>
    Sub LookUpSelectsTheFirstMatch()
        Panel.USDARecords.Items(0).Selected = True
        ' Setting Text raises TextChanged, which runs the search. ForeColor is black when a match
        ' is found.
        Panel.LookUp.Text = "ban"
        Assert.Equal("Bananas, raw", Panel.Desc.Text)
        Assert.Equal(Color.FromArgb(0, 0, 0), Panel.LookUp.ForeColor)
    End Sub

    <Fact>
    Sub LookUpHoldsTheScrollNearTheEndAndTurnsRedOnNoMatch()
        Panel.USDARecords.Items(0).Selected = True
        Panel.LookUp.Text = "Sal"
        ' The scroll stops at 15, and the match is selected on row 3 instead of being moved to row
        ' 0.
        Assert.Equal(15, Panel.RecordScroll.Value)
        Assert.True(Panel.USDARecords.Items(3).Selected)
        Assert.Equal("Salmon, Atlantic, farmed, raw", Panel.Desc.Text)
        Panel.LookUp.Text = "Zz"
        Assert.Equal(Color.FromArgb(255, 0, 0), Panel.LookUp.ForeColor)
    End Sub

    <Fact>
    Sub ClipboardMenuCopiesTheFood()
        Panel.USDARecords.Items(2).Selected = True
        ' The click raises doClipCopy, which MainForm handed to Clipboard.SetText.
        Panel.ClipCopyMenu.PerformClick()
        Assert.Equal(Panel.FoodSel.ProcString, Clipboard.GetText())
        Assert.StartsWith("Bananas, raw" & vbCrLf & "1 Oz" & vbCrLf, Clipboard.GetText())
    End Sub
End Class
