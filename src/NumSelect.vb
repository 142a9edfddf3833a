' Draws and drives a compact numeric picker. A slider with left and right arrow buttons sets a
' whole part from 0 to 100, and a small up and down pair at the right edge sets a tenths digit
' from 0 to 9. Every change goes through updatedata, which paints the control offscreen, copies it
' to the screen and raises ValueChange when the combined value differs from the last one drawn.
' OnMouseDown turns a press into a flag and auto-repeats its step while pumping events;
' OnMouseMove and OnMouseUp clear those flags, and that is what ends the repeat.
Namespace KR
Public Class NumSelect
    Inherits System.Windows.Forms.Control

    Public Event ValueChange(ByVal Value As Single)

    ''' <summary>
    ''' tg draws offscreen into bm; tgscreen draws on the control itself and only ever receives the
    ''' finished bitmap in one DrawImage, so no half-drawn state is shown.
    ''' </summary>
    Private tg As Graphics
    Private tgscreen As Graphics
    Private fnt As Font
    Private fntb As Font
    Private BlackPen As Pen
    Private DarkPen As Pen
    Private WhiteBrush As SolidBrush
    Private SliderBrush As SolidBrush
    Private SliderPen As Pen
    Private SliderX As Integer
    Private BlackBrush As SolidBrush
    Private GreyBrush As SolidBrush
    ''' <summary>
    ''' Each ...Down field is a 0 or 1 flag for a pressed region. It is set in OnMouseDown and
    ''' cleared on mouse up, or, for the four arrows, when the pointer leaves them.
    ''' </summary>
    Private LeftArrowDown As Integer = 0
    Private LeftArrow() As Point = New Point(3) {New Point(3, 7), New Point(8, 2), New Point(8, 12), New Point(3, 7)}
    Private RightArrow() As Point = New Point(3) {New Point(9, 7), New Point(3, 2), New Point(3, 12), New Point(9, 7)}
    Private UpArrow() As Point = New Point(3) {New Point(2, 6), New Point(10, 6), New Point(6, 1), New Point(2, 6)}
    Private DownArrow() As Point = New Point(3) {New Point(2, 9), New Point(10, 9), New Point(6, 13), New Point(2, 9)}
    Private UpArrowDown As Integer = 0
    Private DownArrowDown As Integer = 0
    Private RightArrowDown As Integer = 0
    Private BigLeftDown As Integer = 0
    Private BigRightDown As Integer = 0
    Private bm As Bitmap
    Private dragpos As Integer
    Private orgdragpos As Integer
    Private dragdown As Integer = 0
    Private dragstartx As Integer
    ''' <summary>
    ''' Thumb travel in pixels, Width - 48, onto which mHValue 0 to 100 maps as dragpos 0 to
    ''' maxdrag; the default width of 150 gives 102.
    ''' </summary>
    Private maxdrag As Integer
    Private curvalue As Single = 0
    Private lastvalue As Single = 0
    ''' <summary>
    ''' The whole part starts at 1 while curvalue and lastvalue start at 0, so the first updatedata
    ''' computes 1 and raises ValueChange once.
    ''' </summary>
    Private mHValue As Integer = 1
    Private mDValue As Integer = 0


    Public Sub New()

        MyBase.New()
        ' Setting Size here already raises OnResize, but tg is still Nothing, so the guard there
        ' skips SetSize and the size-dependent setup below runs instead.
        Me.Size = New Size(150, 16)
        RightArrow(0).X = 9 + Me.Width - 24
        RightArrow(1).X = 4 + Me.Width - 24
        RightArrow(2).X = 4 + Me.Width - 24
        RightArrow(3).X = 9 + Me.Width - 24
        UpArrow(0).X = 1 + Me.Width - 12
        UpArrow(1).X = 10 + Me.Width - 12
        UpArrow(2).X = 6 + Me.Width - 12
        UpArrow(3).X = 1 + Me.Width - 12
        DownArrow(0).X = 2 + Me.Width - 12
        DownArrow(1).X = 10 + Me.Width - 12
        DownArrow(2).X = 6 + Me.Width - 12
        DownArrow(3).X = 2 + Me.Width - 12
        bm = New Bitmap(Me.Width, Me.Height)
        maxdrag = Me.Width - 48
        tg = Graphics.FromImage(bm)
        tgscreen = Me.CreateGraphics
        fnt = New Font(FontFamily.GenericSansSerif, 8.25, FontStyle.Regular)
        fntb = New Font(FontFamily.GenericSansSerif, 8.25, FontStyle.Bold)
        SliderBrush = New SolidBrush(Color.DarkGray)
        SliderPen = New Pen(Color.Black)
        WhiteBrush = New SolidBrush(Color.White)
        BlackBrush = New SolidBrush(Color.Black)
        GreyBrush = New SolidBrush(Color.Gray)
        BlackPen = New Pen(Color.Black)
        DarkPen = New Pen(Color.DarkGray)
        ' This goes through the BackColor override, which sets WhiteBrush and calls updatedata, so
        ' it must stay after the brushes, bm and tg are created.
        Me.BackColor = Color.White

    End Sub
    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim timedone As Integer
        Dim timecounter As Integer
        Dim amount As Integer = 0
        ' The thumb's box starts at dragpos + 12. The track left of it pages down by 5, the track
        ' right of it pages up by 5, and the thumb itself starts a drag. x below 12 is the left
        ' arrow, and the 12 pixels before the last 12 are the right arrow. The last 12 are split
        ' at y = 7 into up and down, and a press exactly on y = 7 there sets neither.
        If e.X > 12 And e.X < dragpos + 13 Then
            BigLeftDown = 1
        End If
        If e.X > dragpos + 24 And e.X < Me.Width - 24 Then
            BigRightDown = 1
        End If
        If e.X >= dragpos + 13 And e.X < dragpos + 13 + 12 Then
            dragdown = 1
            dragstartx = e.X
            orgdragpos = dragpos
        End If
        If e.X >= 0 And e.X < 12 Then
            LeftArrowDown = 1
        End If
        If e.X >= Me.Width - 24 And e.X < Me.Width - 12 Then
            RightArrowDown = 1
        End If
        If e.X >= Me.Width - 12 And e.Y < 7 Then
            UpArrowDown = 1
        End If
        If e.X >= Me.Width - 12 And e.Y > 7 Then
            DownArrowDown = 1
        End If
        ' Each pass applies one step for the first set flag in this order, clamps it, redraws and
        ' pumps messages. A drag, or a press that set no flag, falls to Else, redraws once and
        ' leaves.
        While (1)
            If BigLeftDown = 1 Then
                mHValue -= 5
                If mHValue < 0 Then mHValue = 0
                amount += 1
            ElseIf BigRightDown = 1 Then
                mHValue += 5
                If mHValue > 100 Then mHValue = 100
                amount += 1
            ElseIf RightArrowDown = 1 Then
                mHValue += 1
                If mHValue > 100 Then mHValue = 100
                amount += 1
            ElseIf LeftArrowDown = 1 Then
                mHValue -= 1
                If mHValue < 0 Then mHValue = 0
                amount += 1
            ElseIf UpArrowDown = 1 Then
                mDValue += 1
                If mDValue > 9 Then mDValue = 9
                amount += 1
            ElseIf DownArrowDown = 1 Then
                mDValue -= 1
                If mDValue < 0 Then mDValue = 0
                amount += 1
            Else
                Me.updatedata()
                Exit While
            End If
            Me.updatedata()
            Application.DoEvents()
            Dim timestart As Integer = Environment.TickCount
            ' Waits 500 ms after the first step and 100 ms after later ones, giving a pause before
            ' auto-repeat. A negative difference means TickCount wrapped, and it ends the wait.
            ' Once every button flag is 0, the whole handler returns.
            While (1)
                timecounter = Environment.TickCount
                timedone = timecounter - timestart
                If amount = 1 Then
                    If timedone < 0 Or timedone > 500 Then Exit While
                Else
                    If timedone < 0 Or timedone > 100 Then Exit While
                End If
                Application.DoEvents()
                If DownArrowDown + UpArrowDown + RightArrowDown + LeftArrowDown + BigLeftDown + BigRightDown = 0 Then Exit Sub
            End While
        End While
    End Sub
    Private Sub NumSelect_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        Dim newdragpos As Integer
        If dragdown = 1 Then
            ' The thumb follows the pointer's offset from the press, and the pixel position is
            ' scaled back to 0 to 100. With maxdrag 102, starting at dragpos 51 and moving 20
            ' pixels right gives 71 * 100 / 102, which CInt rounds to 70.
            newdragpos = e.X - dragstartx + orgdragpos
            mHValue = CInt(newdragpos * (100 / maxdrag))
            If mHValue < 0 Then mHValue = 0
            If mHValue > 100 Then mHValue = 100
            Me.updatedata()
        End If
        ' Only the four arrow flags are dropped when the pointer leaves their box, which stops the
        ' repeat loop; the paging flags stay set until mouse up.
        If LeftArrowDown = 1 Then
            If e.X < 0 Or e.X > 12 Or e.Y < 0 Or e.Y > 16 Then
                LeftArrowDown = 0
            End If
        End If
        If RightArrowDown = 1 Then
            If e.X < Me.Width - 24 Or e.X > Me.Width - 12 Or e.Y < 0 Or e.Y > 16 Then
                RightArrowDown = 0
            End If
        End If
        If UpArrowDown = 1 Then
            If e.X < Me.Width - 12 Or e.X > Me.Width Or e.Y >= 7 Or e.Y < 0 Then
                UpArrowDown = 0
            End If
        End If
        If DownArrowDown = 1 Then
            If e.X < Me.Width - 12 Or e.X > Me.Width Or e.Y > Me.Height Or e.Y < 7 Then
                DownArrowDown = 0
            End If
        End If
        Me.updatedata()
    End Sub
    Protected Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Clearing every flag makes the repeat loop in OnMouseDown return at its next DoEvents
        ' check, and it ends any thumb drag.
        LeftArrowDown = 0
        UpArrowDown = 0
        DownArrowDown = 0
        RightArrowDown = 0
        BigRightDown = 0
        BigLeftDown = 0
        dragdown = 0
        Me.updatedata()
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' Draws through tgscreen rather than e.Graphics, so a paint copies the whole bitmap and
        ' can raise ValueChange if the value changed since the last draw.
        Me.updatedata()
    End Sub
    Public Sub updatedata()
        tg.DrawRectangle(Me.BlackPen, 0, 0, Me.Width - 1, Me.Height - 1)
        tg.FillRectangle(WhiteBrush, 13, 1, Me.Width - 36, 14)
        tg.DrawString("Weight", Me.fnt, GreyBrush, 45, 0)


        If LeftArrowDown = 1 Then
            tg.FillRectangle(BlackBrush, 1, 1, 11, 14)
            tg.DrawRectangle(Me.BlackPen, 0, 0, 12, Me.Height - 1)
            tg.FillPolygon(WhiteBrush, LeftArrow)
        Else
            tg.FillRectangle(SliderBrush, 1, 1, 11, 14)
            tg.DrawRectangle(Me.BlackPen, 0, 0, 12, Me.Height - 1)
            tg.FillPolygon(BlackBrush, LeftArrow)
        End If


        If UpArrowDown = 1 Then
            tg.FillRectangle(BlackBrush, Me.Width - 12, 1, 11, 7)
            tg.DrawRectangle(Me.BlackPen, Me.Width - 12, 0, 11, 7)
            tg.FillPolygon(WhiteBrush, UpArrow)
        Else
            tg.FillRectangle(SliderBrush, Me.Width - 12, 1, 11, 7)
            tg.DrawRectangle(Me.BlackPen, Me.Width - 12, 0, 11, 7)
            tg.FillPolygon(BlackBrush, UpArrow)
        End If

        If DownArrowDown = 1 Then
            tg.FillRectangle(BlackBrush, Me.Width - 12, 8, 11, 7)
            tg.DrawRectangle(Me.BlackPen, Me.Width - 12, 7, 11, 8)
            tg.FillPolygon(WhiteBrush, DownArrow)
        Else
            tg.FillRectangle(SliderBrush, Me.Width - 12, 8, 11, 7)
            tg.DrawRectangle(Me.BlackPen, Me.Width - 12, 7, 11, 8)
            tg.FillPolygon(BlackBrush, DownArrow)
        End If

        If RightArrowDown = 1 Then
            tg.FillRectangle(BlackBrush, Me.Width - 23, 1, 12, 14)
            tg.DrawRectangle(Me.BlackPen, Me.Width - 24, 0, 12, Me.Height - 1)
            tg.FillPolygon(WhiteBrush, RightArrow)
        Else
            tg.FillRectangle(SliderBrush, Me.Width - 23, 1, 12, 14)
            tg.DrawRectangle(Me.BlackPen, Me.Width - 24, 0, 12, Me.Height - 1)
            tg.FillPolygon(BlackBrush, RightArrow)
        End If

        ' The thumb position is derived from mHValue on every draw. For example, 50 with maxdrag
        ' 102 gives dragpos 51 and a thumb box from x 63 to 75, and the three lines are its grip.
        dragpos = CInt(mHValue * (maxdrag / 100))
        tg.FillRectangle(SliderBrush, Me.dragpos + 13, 1, 12, Me.Height - 2)
        tg.DrawRectangle(Me.BlackPen, Me.dragpos + 12, 0, 12, Me.Height - 1)

        tg.DrawLine(Me.BlackPen, Me.dragpos + 16, 4, Me.dragpos + 16, Me.Height - 5)
        tg.DrawLine(Me.BlackPen, Me.dragpos + 18, 4, Me.dragpos + 18, Me.Height - 5)
        tg.DrawLine(Me.BlackPen, Me.dragpos + 20, 4, Me.dragpos + 20, Me.Height - 5)

        tgscreen.DrawImage(bm, 0, 0)
        ' curvalue is refreshed only here, so Value reads the last drawn state; mHValue 42 and
        ' mDValue 7 give 42.7. The event fires only on a change, so repeated paints stay silent.
        curvalue = mHValue + mDValue / 10
        If lastvalue <> curvalue Then
            RaiseEvent ValueChange(curvalue)
        End If
        lastvalue = curvalue
    End Sub
    Public Property Value() As Single
        Get
            Value = curvalue
        End Get

        Set(ByVal Value As Single)
            ' Fix truncates toward zero and the remainder times 10 becomes the tenths digit, so
            ' 42.7 gives 42 and 7. The setter does not clamp; only the mouse handlers hold the
            ' ranges 0 to 100 and 0 to 9.
            mHValue = Fix(Value)
            mDValue = (Value - Me.mHValue) * 10
            updatedata()
        End Set
    End Property
    Public Overrides Property ForeColor() As Color
        Get
            Return SliderBrush.Color
        End Get
        Set(ByVal value As Color)
            SliderBrush.Color = value
            Me.updatedata()
        End Set
    End Property
    Public Overrides Property BackColor() As Color
        Get
            Return WhiteBrush.Color
        End Get
        Set(ByVal value As Color)
            WhiteBrush.Color = value
            Me.updatedata()
        End Set
    End Property
    ''' <summary>
    ''' Rebuilds everything that depends on the size: the bitmap, its Graphics, the screen Graphics,
    ''' the arrow positions and the drag range.
    ''' </summary>
    Public Sub SetSize(ByVal tsize As Size)
        Me.Width = tsize.Width
        Me.Height = tsize.Height
        ' Each GDI object is disposed before its replacement is made, and tg is rebuilt after bm
        ' because it draws into the bitmap it was created from.
        bm.Dispose()
        bm = New Bitmap(Me.Width, Me.Height)
        tg.Dispose()
        tg = Graphics.FromImage(bm)
        tgscreen.Dispose()
        tgscreen = Me.CreateGraphics
        RightArrow(0).X = 9 + Me.Width - 24
        RightArrow(1).X = 4 + Me.Width - 24
        RightArrow(2).X = 4 + Me.Width - 24
        RightArrow(3).X = 9 + Me.Width - 24
        UpArrow(0).X = 1 + Me.Width - 12
        UpArrow(1).X = 10 + Me.Width - 12
        UpArrow(2).X = 6 + Me.Width - 12
        UpArrow(3).X = 1 + Me.Width - 12
        DownArrow(0).X = 2 + Me.Width - 12
        DownArrow(1).X = 10 + Me.Width - 12
        DownArrow(2).X = 6 + Me.Width - 12
        DownArrow(3).X = 2 + Me.Width - 12
        maxdrag = Me.Width - 48
        updatedata()
    End Sub
    ''' <summary>
    ''' A size set through Size or Width, as the designer, docking and anchoring do, rebuilds the
    ''' same way.
    ''' </summary>
    Protected Overrides Sub OnResize(ByVal e As EventArgs)
        MyBase.OnResize(e)
        ' The tg check skips the rebuild while the constructor is still running, before the
        ' drawing objects exist.
        If Not tg Is Nothing Then SetSize(Me.Size)
    End Sub
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Base disposal runs first. Then, only on an explicit dispose, every pen, brush, font,
        ' bitmap and Graphics the control created is released.
        MyBase.Dispose(disposing)
        If disposing Then
            For Each d As IDisposable In New IDisposable() {tg, tgscreen, bm, fnt, fntb, BlackPen, DarkPen, WhiteBrush, SliderBrush, SliderPen, BlackBrush, GreyBrush}
                d.Dispose()
            Next
        End If
    End Sub


End Class
End Namespace
