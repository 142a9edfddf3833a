' A two-state text toggle. Each mouse press steps an integer value from 1 up to a maximum of 2,
' wraps it back to 1, raises ValueChange and redraws. All drawing goes through updatedata. It
' paints into the off-screen bitmap bm through tg, then copies the bitmap to the screen through
' tgscreen. The paint override and every setter share that one path, so bm and both Graphics
' objects must stay sized to the control, which SetSize and OnResize keep true.
Namespace KR
Public Class ClickBox
    Inherits Control
    ''' <summary>
    ''' Raised only from OnMouseDown; setting Value in code does not raise it.
    ''' </summary>
    Event ValueChange(ByVal Value As Integer)
    Private tg As Graphics
    Private tgscreen As Graphics
    Private fnt As Font
    Private fntb As Font
    Private BlackPen As Pen
    Private DarkPen As Pen
    Private WhiteBrush As SolidBrush
    ''' <summary>
    ''' Holds the last measured caption size, used to center the caption.
    ''' </summary>
    Private tf As New SizeF
    Private SliderBrush As SolidBrush
    Private SliderPen As Pen
    Private SliderX As Integer
    Private BlackBrush As SolidBrush
    Private bm As Bitmap
    Public Sub New()
        ' Setting Size here raises OnResize while tg is still Nothing, so the guard there skips
        ' the rebuild and the next lines build the buffer instead.
        Size = New Size(100, 16)
        bm = New Bitmap(Width, Height)
        tg = Graphics.FromImage(bm)
        tgscreen = CreateGraphics()
        fnt = New Font(FontFamily.GenericSansSerif, 8.25, FontStyle.Regular)
        fntb = New Font(FontFamily.GenericSansSerif, 8.25, FontStyle.Bold)

        SliderBrush = New SolidBrush(Color.LightSalmon)
        SliderPen = New Pen(Color.Black)
        WhiteBrush = New SolidBrush(Color.White)
        BlackBrush = New SolidBrush(Color.Black)
        BlackPen = New Pen(Color.Black)
        DarkPen = New Pen(Color.DarkGray)
        ' This goes through the overridden BackColor setter, which calls updatedata, so it must
        ' come after tg and the brushes and pens exist.
        BackColor = Color.White

    End Sub

    ''' <summary>
    ''' Redraws through tgscreen instead of the Graphics passed in e.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)

        updatedata()
    End Sub
    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Any mouse button advances the value. With mValue 2 and mMaxValue 2 the step gives 3,
        ' which wraps to 1.
        mValue = mValue + 1
        If mValue > mMaxValue Then
            mValue = 1
        End If
        RaiseEvent ValueChange(mValue)

        updatedata()

    End Sub
    Sub updatedata()

        tg.FillRectangle(WhiteBrush, 0, 0, Width - 1, Height - 1)
        ' The border is drawn one pixel short of the width and height so its right and bottom
        ' edges land inside the bitmap.
        tg.DrawRectangle(BlackPen, 0, 0, Width - 1, Height - 1)
        ' Only a value of 1 shows Text1. Every other value shows Text2, including 0 or a negative
        ' set through Value.
        If mValue = 1 Then
            tf = tg.MeasureString(mText & " " & mText1, Font)
            ' Centers the caption horizontally: at width 100 and a caption 40 wide, x is 50 - 20 =
            ' 30. The control's Font property is used here.
            tg.DrawString(mText & " " & mText1, Font, BlackBrush, CSng(Width / 2 - tf.Width / 2), 1)

        Else
            tf = tg.MeasureString(mText & " " & mText2, Font)
            tg.DrawString(mText & " " & mText2, Font, BlackBrush, CSng(Width / 2 - tf.Width / 2), 1)

        End If
        tgscreen.DrawImage(bm, 0, 0)

    End Sub
    Dim mText1 As String
    Property Text1() As String
        Get

            Return mText1
        End Get
        Set(ByVal Value As String)
            mText1 = Value
            updatedata()
        End Set
    End Property
    Dim mText2 As String
    Property Text2() As String
        Get

            Return mText2
        End Get
        Set(ByVal Value As String)
            mText2 = Value
            updatedata()
        End Set
    End Property
    Dim mValue As Integer = 1
    Dim mMaxValue As Integer = 2
    Property Value() As Integer
        Get

            Return mValue
        End Get
        Set(ByVal Value As Integer)
            mValue = Value
            ' Only values above the maximum wrap: Value = 5 stores 1, while Value = 0 stays 0.
            If mValue > mMaxValue Then
                mValue = 1
            End If

            updatedata()
        End Set
    End Property
    Dim mText As String = ""
    Public Overrides Property Text() As String
        Get

            Return mText
        End Get
        Set(ByVal Value As String)
            ' Stored in mText only, without setting the base Control.Text.
            mText = Value
            updatedata()
        End Set
    End Property
    Public Overrides Property ForeColor() As Color
        Get
            ' The color lives in the text brush, so the getter reads the brush and the setter
            ' redraws at once.
            Return BlackBrush.Color
        End Get
        Set(ByVal Value As Color)
            BlackBrush.Color = Value
            updatedata()
        End Set
    End Property
    Public Overrides Property BackColor() As Color
        Get
            Return WhiteBrush.Color
        End Get
        Set(ByVal Value As Color)
            WhiteBrush.Color = Value
            updatedata()
        End Set
    End Property
    Public Sub SetSize(ByVal tsize As System.Drawing.Size)
        ' Width and Height are set before the new bitmap is made so the buffer matches the new
        ' size. tg is rebuilt because it still draws into the old bitmap, and tgscreen because
        ' Mono clips it to the size it was made at.
        Width = tsize.Width
        Height = tsize.Height
        bm.Dispose()
        bm = New Bitmap(Width, Height)
        tg.Dispose()
        tg = Graphics.FromImage(bm)
        tgscreen.Dispose()
        tgscreen = CreateGraphics()
        updatedata()
    End Sub
    ' A size set through Size or Width, as the designer, docking and anchoring do, rebuilds the same
    ' way.
    Protected Overrides Sub OnResize(ByVal e As EventArgs)
        MyBase.OnResize(e)
        If Not tg Is Nothing Then SetSize(Size)
    End Sub
    ''' <summary>
    ''' The base control is disposed first. Then, on explicit disposal, each drawing object in the
    ''' list is released.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
        If disposing Then
            For Each d As IDisposable In New IDisposable() {tg, tgscreen, bm, fnt, fntb, SliderBrush, SliderPen, WhiteBrush, BlackBrush, BlackPen, DarkPen}
                d.Dispose()
            Next
        End If
    End Sub
End Class
End Namespace
