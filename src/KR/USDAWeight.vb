' Shows a scrollable, searchable list of foods read from a table of fixed 89-byte records beside
' the assembly, and turns the selected record's nutrient values into totals for a chosen weight in
' ounces or grams. Each record is a length-prefixed description followed by seven Singles. Every
' read first seeks through getUSDArecord or drawUSDA, because all methods share the one
' BinaryReader's position. Scrolling calls drawUSDA, which fills the nine visible rows and
' remembers each row's record number. Typing in LookUp runs a prefix search that scrolls to and
' selects the hit, and a change of selection, weight or unit runs USDAupdate, which fills FoodSel
' and the detail row that the context menu hands out through doClipCopy.
Imports System.IO
Imports Microsoft.WindowsCE.Forms

Namespace KR
Partial Public Class USDAWeight

    ''' <summary>
    ''' Raised only from the context menu, carrying FoodSel.ProcString.
    ''' </summary>
    Public Event doClipCopy(ByVal tData As String)


    Dim loading As Integer = 1
    ''' <summary>
    ''' Maps each visible row index (0 to 8) to the 1-based record number drawn there, so a selected
    ''' row can be turned back into a file seek.
    ''' </summary>
    Dim usdarecordsx(10) As Integer


    ''' <summary>
    ''' 1 when the table opened; every file access checks it first.
    ''' </summary>
    Dim FileOpen As Integer
    Dim mSpeed As Integer
    Dim mymodid As Integer

    Dim CurUSDAWeightValue As Single
    ''' <summary>
    ''' Multiplier applied to the per-record values; USDAupdate recomputes it from the weight and
    ''' the unit.
    ''' </summary>
    Dim curUSDAConversionValue As Single = 1

    Dim fsUSDA As FileStream
    Dim brUSDA As BinaryReader
    Dim bwUSDA As BinaryWriter

    ''' <summary>
    ''' Number of records in the table, or 925 when the file could not be opened.
    ''' </summary>
    Dim maxnum As Integer

    ''' <summary>
    ''' Holds the values last computed by USDAupdate, which the clipboard menu sends out.
    ''' </summary>
    Public FoodSel As FoodItem

Sub New()


        ' Stays 1 until every control exists, which blocks USDAupdate, UpdateIndicator and the scroll
        ' bar's redraw.
        loading = 1

        Me.Location = New Point(0, 0)
        Me.Size = New Size(240, 269)

        FileOpen = 0
        Try
            ' On any failure, FileOpen stays 0 and the panel is still built, showing "No File" and
            ' zeros instead of records.
            fsUSDA = New FileStream(getmypath() + "\nmsup2.dll", FileMode.Open)
            brUSDA = New BinaryReader(fsUSDA)
            FileOpen = 1
        Catch
            FileOpen = 0
        End Try
        ' Counted before the scroll bar is built, since its Maximum is the record count.
        maxnum = countRecords()
        FoodSel = New FoodItem
        Me.BackColor = System.Drawing.Color.FromArgb(255, 221, 255)

        NumSelector = New NumSelect
        NumSelector.Location = New Point(4, 64)
        NumSelector.SetSize(New Size(Me.Width - 110, 16))
        NumSelector.Value = 1
        NumSelector.ForeColor = Color.DarkSalmon
        NumSelector.BackColor = System.Drawing.Color.FromArgb(255, 224, 192)
        Me.Controls.Add(NumSelector)

        ClickerBox = New ClickBox
        ' Placed just right of NumSelector, overlapping it by one pixel.
        ClickerBox.Location = New Point(NumSelector.Left + NumSelector.Width - 1, 64)
        ClickerBox.SetSize(New Size(Me.Width - ClickerBox.Left - 19, 16))
        ClickerBox.Text1 = "Oz"
        ClickerBox.Text2 = "g"
        ClickerBox.Value = 1
        ClickerBox.BackColor = System.Drawing.Color.FromArgb(255, 224, 192)
        ClickerBox.Font = New System.Drawing.Font(System.Drawing.FontFamily.GenericSansSerif, 8.25!, System.Drawing.FontStyle.Bold)
        Me.Controls.Add(ClickerBox)

        RecordScroll = New System.Windows.Forms.VScrollBar
        RecordScroll.Location = New Point(Me.Width - 20, 33)
        RecordScroll.Size = New Size(16, Me.Height - 36)
        ' A page step of 9 matches the nine rows that drawUSDA fills.
        RecordScroll.LargeChange = 9
        RecordScroll.Maximum = maxnum
        RecordScroll.Minimum = 1
        RecordScroll.Value = 1
        Me.Controls.Add(RecordScroll)

        Desc = New TextBoxPlus
        Desc.Top = 33
        Desc.Left = 4
        Desc.Height = 32
        Desc.Width = Me.Width - 23
        Desc.Locked = True
        Desc.Multiline = True
        Desc.TextAlign = HorizontalAlignment.Center
        Desc.BackColor = Color.FromArgb(255, 245, 255)
        Desc.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.Controls.Add(Desc)

        LookUp = New TextBoxPlus
        LookUp.Top = 4
        LookUp.Left = 4
        LookUp.Height = 22
        LookUp.Width = 67
        LookUp.InputPanel = inpobject
        LookUp.Multiline = False
        LookUp.BackColor = Color.FromArgb(255, 245, 255)
        LookUp.Font = New System.Drawing.Font("Tahoma", 9, System.Drawing.FontStyle.Bold)
        LookUp.ForeColor = System.Drawing.Color.Firebrick
        Me.Controls.Add(LookUp)



        MainLabel = New Label
        MainLabel.Top = 2
        MainLabel.Left = 76
        MainLabel.Height = 27
        MainLabel.Width = 129
        MainLabel.Font = New System.Drawing.Font("Tahoma", 9, System.Drawing.FontStyle.Bold)
        MainLabel.TextAlign = ContentAlignment.TopCenter
        MainLabel.Text = "Weight Based Nutrition Tables"
        Me.Controls.Add(MainLabel)

        USDADetail = New System.Windows.Forms.ListView
        USDADetail.Location = New Point(4, 79)
        USDADetail.Size = New Size(Me.Width - 23, 47)
        Me.Controls.Add(USDADetail)
        USDADetail.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular)

        USDADetail.Columns.Add("Cal", 35, HorizontalAlignment.Center)
        USDADetail.Columns.Add("Fat", 35, HorizontalAlignment.Center)
        USDADetail.Columns.Add("Cho", 35, HorizontalAlignment.Center)
        USDADetail.Columns.Add("Sod", 35, HorizontalAlignment.Center)
        USDADetail.Columns.Add("Crb", 35, HorizontalAlignment.Center)
        USDADetail.Columns.Add("Fib", 35, HorizontalAlignment.Center)
        USDADetail.Columns.Add("Pro", 35, HorizontalAlignment.Center)

        USDADetail.View = View.Details
        USDADetail.HeaderStyle = ColumnHeaderStyle.Clickable
        ' The single detail row; USDAupdate later writes only its text and the first six subitems.
        Dim i As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem
        i.Text = ""
        i.SubItems.Add("")
        i.SubItems.Add("")
        i.SubItems.Add("")
        i.SubItems.Add("")
        i.SubItems.Add("")
        i.SubItems.Add("")
        i.SubItems.Add("")
        i.SubItems.Add("")
        i.SubItems.Add("")
        i.SubItems.Add("")
        i.SubItems.Add("")
        USDADetail.Items.Add(i)

        USDARecords = New System.Windows.Forms.ListView
        USDARecords.Location = New Point(4, 125)
        USDARecords.Size = New Size(Me.Width - 23, 141)
        Me.Controls.Add(USDARecords)
        USDARecords.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular)
        USDARecords.Columns.Add("Descripion", 400, HorizontalAlignment.Left)

        USDARecords.View = View.Details
        USDARecords.HeaderStyle = ColumnHeaderStyle.None
        USDARecords.FullRowSelect = True
        USDARecords.MultiSelect = False
        Dim idx As Integer
        Dim i2 As System.Windows.Forms.ListViewItem
        ' The nine rows are created once here; drawUSDA only rewrites their text.
        For idx = 1 To 9
            usdarecordsx(idx) = 0
            i2 = New ListViewItem
            i2.Text = ""
            USDARecords.Items.Add(i2)
        Next

        ' While loading is 1, this call and the one inside drawUSDA return at once, so drawUSDA(1)
        ' only fills the rows.
        USDAupdate()
        drawUSDA(1)

        mSpeed = 5


        PopMenu = New ContextMenu
        ClipCopyMenu = New MenuItem
        PopMenu.MenuItems.Add(ClipCopyMenu)
        ClipCopyMenu.Text = "Copy Ingredient to Clipboard"
        USDARecords.ContextMenu = PopMenu

        loading = 0
        ' Now it runs for real, but with no row selected yet it only sets the indicator and the
        ' conversion factor.
        USDAupdate()

    End Sub
    ''' <summary>
    ''' Draws a one-pixel bevel: light on the left and top edges, dark on the right and bottom.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)

        Dim G As System.Drawing.Graphics = e.Graphics
        Dim Pen As Pen
        Pen = New Pen(Color.Black)
        Pen.Color = Color.AliceBlue
        G.DrawLine(Pen, 1, Me.Height - 2, 1, 1)
        G.DrawLine(Pen, 1, 1, Me.Width - 2, 1)
        Pen.Color = Color.SteelBlue
        G.DrawLine(Pen, Me.Width - 2, 1, Me.Width - 2, Me.Height - 2)
        G.DrawLine(Pen, Me.Width - 2, Me.Height - 2, 1, Me.Height - 2)
        Pen.Dispose()

    End Sub
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
        ' The food table is closed with the panel, so the next panel can open it.
        If disposing And FileOpen = 1 Then brUSDA.Close()
    End Sub
    Private Sub LookUp_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LookUp.TextChanged
        lookupcheck(LookUp.Text)
    End Sub
    Private Sub USDARecords_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles USDARecords.SelectedIndexChanged
        USDAupdate()
    End Sub
    Private Sub NumSelector_ValueChanged(ByVal tvalue As Single) Handles NumSelector.ValueChange
        CurUSDAWeightValue = tvalue
        USDAupdate()
    End Sub
    Private Sub DualSelector_ValueChanged(ByVal tvalue As Integer) Handles ClickerBox.ValueChange
        USDAupdate()
    End Sub
    Private Sub UpdateIndicator()
        ' Guarded because the constructor calls USDAupdate before ClickerBox and NumSelector all
        ' exist.
        If loading = 1 Then Exit Sub
        ClickerBox.Text = NumSelector.Value.ToString()
    End Sub

    ''' <summary>
    ''' Programmatic changes from lookupcheck also land here, so the rows are redrawn whenever a
    ''' search moves the scroll bar.
    ''' </summary>
    Private Sub RecordScroll_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RecordScroll.ValueChanged
        If loading = 1 Then Exit Sub
        drawUSDA(RecordScroll.Value)
    End Sub
    Private Sub lookupcheck(ByVal tx As String)

        Dim lout As Long
        Dim maxi As Integer

        If tx = "" Then Exit Sub
        If FileOpen = 0 Then GoTo gifs

        ' The highest start record that keeps the hit in view while the last rows stay filled. For
        ' example, with 925 records maxi is 919, and a hit at 922 scrolls to 919 and selects row
        ' 3, which drawUSDA has filled with record 922.
        maxi = maxnum - 6

        lout = USDAlookup(tx)
        If lout > maxi Then
            RecordScroll.Value = maxi
            USDARecords.Items(CInt(lout - maxi)).Selected = True
        Else
            RecordScroll.Value = lout
            USDARecords.Items(0).Selected = True
        End If


gifs:
    End Sub
    ''' <summary>
    ''' Binary search for the first record whose description starts with targstr, ignoring case; it
    ''' relies on the records being in ascending order of description. It always returns the last
    ''' probed record, so lookupcheck still scrolls near the spot on a miss, and it shows a miss by
    ''' turning the LookUp text red.
    ''' </summary>
    Public Function USDAlookup(ByVal targstr As String) As Long
        Dim ts As String
        Dim loopprot As Long = 0
        Dim tmp, cur As Long     'cur is record center
        Dim high, low, dm1, dm2 As Long

        If FileOpen = 0 Then GoTo gifs

        high = maxnum
        low = 1
        If USDARecords.SelectedIndices.Count = 0 Then  'start at middle of database if no record is slect
            ' Assigning the division to a Long rounds it: 925 records give 462.5, which becomes
            ' 462.
            cur = maxnum / 2
        Else
            ' Starting from the current selection, the first probe is that record, while low and
            ' high still span the whole table.
            cur = usdarecordsx(USDARecords.SelectedIndices(0))
        End If
        dm2 = 0
        dm1 = 0
        tmp = 0
        Do
            getUSDArecord(cur)
            ts = brUSDA.ReadString
            If Mid(ts, 1, Len(targstr)).ToUpper() = targstr.ToUpper() Then
                tmp = cur
                LookUp.ForeColor = Color.FromArgb(0, 0, 0)
                Exit Do
            End If
            ' The bounds and the probe did not move since the last pass, so the search has
            ' stalled.
            If dm1 = high And dm2 = low And tmp = cur Then
                tmp = cur
                LookUp.ForeColor = Color.FromArgb(255, 0, 0)

                Exit Do
            End If
            dm1 = high
            dm2 = low
            tmp = cur
            ' Target sorts after this prefix, so the search moves up into the upper half between
            ' the probe and high.
            If targstr.ToUpper() > Mid(ts, 1, Len(targstr)).ToUpper() Then
                low = cur
                cur = ((high - low) / 2) + low
            Else
                high = cur
                ' Moves to the middle of the lower half, one below it. From high 462 and low 1
                ' this gives 462 - 230.5 - 1 = 230.5, which rounds to 230, and it is clamped so it
                ' never goes below record 1.
                cur = high - ((high - low) / 2) - 1
                If cur < 1 Then cur = 1
            End If
            If cur > high Or cur < low Then
                tmp = cur
                LookUp.ForeColor = Color.FromArgb(255, 0, 0)
                Exit Do
            End If

            loopprot += 1
            ' Caps the search at 25 passes, which covers a binary search over the table sizes seen
            ' here.
            If loopprot > 25 Then
                MsgBox("Too Much")
                tmp = cur
                LookUp.ForeColor = Color.FromArgb(255, 0, 0)
                Exit Do
            End If
        Loop

gifs:
        Return tmp
    End Function

    Public Sub USDAupdate()

        If loading = 1 Then Exit Sub
        UpdateIndicator()

        ' Value 1 of ClickerBox means ounces, so the stored values are per ounce and the weight is
        ' the multiplier. For grams the weight is converted to ounces, so 100 g gives a factor of
        ' 3.527.
        If ClickerBox.Value = 1 Then
            curUSDAConversionValue = NumSelector.Value
        Else
            curUSDAConversionValue = NumSelector.Value * 0.03527
        End If

        ' Returns before any file access when nothing is selected, leaving FoodSel and the detail
        ' row as they were.
        If USDARecords.SelectedIndices.Count = 0 Then Exit Sub
        LastMod = mymodid
        If FileOpen = 1 Then

            getUSDArecord(usdarecordsx(USDARecords.SelectedIndices(0)))
            ' Commas in the stored description get a following space so the locked multiline box
            ' can wrap.
            Desc.Text = Replace(brUSDA.ReadString.TrimEnd, ",", ", ")

            FoodSel.Desc = Desc.Text

            If ClickerBox.Value = 1 Then
                FoodSel.Port = ClickerBox.Text & " Oz"
            Else
                FoodSel.Port = ClickerBox.Text & " g"
            End If

            ' The seven Singles must be read in this file order: Cal, Sod, Pro, Fat, Crb, Cho,
            ' Fib. Reading them in another order would shift every value.
            FoodSel.Cal = brUSDA.ReadSingle() * curUSDAConversionValue
            FoodSel.Sod = brUSDA.ReadSingle() * curUSDAConversionValue
            FoodSel.Pro = brUSDA.ReadSingle() * curUSDAConversionValue

            FoodSel.Fat = brUSDA.ReadSingle() * curUSDAConversionValue
            FoodSel.Crb = brUSDA.ReadSingle() * curUSDAConversionValue
            FoodSel.Cho = brUSDA.ReadSingle() * curUSDAConversionValue
            FoodSel.Fib = brUSDA.ReadSingle() * curUSDAConversionValue

        Else
            Desc.Text = "No File"
            FoodSel.Desc = ""

            FoodSel.Port = ClickerBox.Text

            FoodSel.Cal = 0
            FoodSel.Sod = 0
            FoodSel.Pro = 0

            FoodSel.Fat = 0
            FoodSel.Crb = 0
            FoodSel.Cho = 0
            FoodSel.Fib = 0
        End If

        ' Written in the column order Cal, Fat, Cho, Sod, Crb, Fib, Pro, which differs from the
        ' file order.
        USDADetail.Items(0).Text = cvtdisplay(FoodSel.Cal)
        USDADetail.Items(0).SubItems(1).Text = cvtdisplay(FoodSel.Fat)
        USDADetail.Items(0).SubItems(2).Text = cvtdisplay(FoodSel.Cho)
        USDADetail.Items(0).SubItems(3).Text = cvtdisplay(FoodSel.Sod)
        USDADetail.Items(0).SubItems(4).Text = cvtdisplay(FoodSel.Crb)
        USDADetail.Items(0).SubItems(5).Text = cvtdisplay(FoodSel.Fib)
        USDADetail.Items(0).SubItems(6).Text = cvtdisplay(FoodSel.Pro)

    End Sub

    Private Sub drawUSDA(ByVal st As Long) 'Start record
        Dim idx As Integer
        Dim tidx As Long
        Dim ers As Exception
        idx = 0
        ' Always fills all nine rows. Record numbers past maxnum get blank text but are still
        ' stored in usdarecordsx.
        For tidx = st To st + 8
            If tidx <= maxnum And FileOpen = 1 Then
                ' Records are 1-based, so record n starts at byte 89 * (n - 1); record 1 starts at
                ' 0.
                brUSDA.BaseStream.Seek((89 * tidx) - 89, SeekOrigin.Begin)
                Try
                    ' A failed read leaves the row's previous text in place.
                    USDARecords.Items(idx).Text = brUSDA.ReadString.TrimEnd
                Catch ex As Exception
                    ers = ex
                End Try
            Else
                USDARecords.Items(idx).Text = ""
            End If
            usdarecordsx(idx) = tidx
            idx = idx + 1
        Next

        ' Refreshes the detail values, because the selected row may now map to a different record.
        USDAupdate()
    End Sub
    Private Function getmypath() As String

        Dim codeBase As String = System.Reflection.Assembly.GetExecutingAssembly().GetName().CodeBase
        ' CodeBase is a URI, so it is converted to a local path before the directory is taken.
        Return System.IO.Path.GetDirectoryName(New Uri(codeBase).LocalPath)
    End Function
    Private Sub getUSDArecord(ByVal trec As Long)
        ' Record numbers below 1 (such as the 0 held before any draw) and a missing file leave the
        ' stream where it is.
        If trec < 1 Or FileOpen = 0 Then Exit Sub
        brUSDA.BaseStream.Seek((89 * trec) - 89, SeekOrigin.Begin)
    End Sub
    Public Function countRecords()
        If FileOpen = 0 Then Return 925
        brUSDA.BaseStream.Seek(0, SeekOrigin.End)
        ' The record count is the file length divided by the 89-byte record size; this leaves the
        ' stream at its end, which is harmless because every read seeks first.
        Return brUSDA.BaseStream.Position / 89


    End Function
    Private Sub ClipCopyMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ClipCopyMenu.Click
        ' A Record value of -1 on FoodSel suppresses the copy.
        If FoodSel.Record = -1 Then Exit Sub
        RaiseEvent doClipCopy(FoodSel.ProcString)
    End Sub

End Class
End Namespace
