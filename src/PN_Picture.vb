''' <summary>
''' A PictureBox that works as a clickable image button: it switches its shown picture among the
''' off, on and disabled images and draws a caption over it. Each switch puts a new Bitmap copy of
''' the stored image into Image, so the stored images act as templates. Hover shows the on image,
''' and leaving goes back to off unless checked. Enabling or disabling picks the disabled image or
''' the image for the checked state, and the first paint sets the starting image. Setting the image
''' properties does not change Image until one of these events runs, and the control never shows
''' focus, passing it to the next control or to a hidden inner button.
''' </summary>
Public Class PN_Picture
    Inherits PictureBox
    Public Sub New()

        Me.Cursor = Cursors.Hand
        ' The inner button is a flat, transparent, 1×1 focus target, and its own Click also runs
        ' PN_Picture_Click.
        btnVirtual = New Button
        btnVirtual.Name = "btn" & Name
        btnVirtual.Location = New Point(0, 0)
        btnVirtual.Text = ""
        btnVirtual.TextAlign = ContentAlignment.MiddleCenter
        btnVirtual.FlatStyle = FlatStyle.Flat
        btnVirtual.FlatAppearance.MouseOverBackColor = Color.Transparent
        btnVirtual.FlatAppearance.MouseDownBackColor = Color.Transparent
        btnVirtual.BackColor = Color.Transparent
        btnVirtual.ForeColor = Color.Transparent

        btnVirtual.Height = 1
        btnVirtual.Width = 1
        AddHandler btnVirtual.Click, AddressOf PN_Picture_Click
        Me.Controls.Add(btnVirtual)
        ' It stays hidden until the first click, when PN_Picture_Click shows it so that Select can
        ' give it focus.
        btnVirtual.Visible = False


    End Sub
    Private vPN_ImageOff As Image
    Private vPN_ImageOn As Image
    Private vPN_Text As String
    Private vPN_ImageDisabled As Image
    Private vPN_Checked As Boolean
    Private vPN_TextAlign As ContentAlignment = ContentAlignment.MiddleCenter
    Private vPN_TextColor As Color = Color.White
    ''' <summary>
    ''' Set on the first Paint, so the starting image is applied only once.
    ''' </summary>
    Private varPaint As Boolean = False
    Private btnVirtual As Button

    Public Property PN_Checked() As Boolean
        Get
            Return Me.vPN_Checked
        End Get
        Set(ByVal Value As Boolean)
            Me.vPN_Checked = Value
            ' False shows a copy of the off image and True a copy of the on image; if that image
            ' is Nothing, Image stays as it was.
            If Not IsNothing(vPN_ImageOff) And Not vPN_Checked Then
                Dim newBitMap As New Bitmap(vPN_ImageOff)
                Me.Image = newBitMap
            End If
            If Not IsNothing(vPN_ImageOn) And vPN_Checked Then
                Dim newBitMap As New Bitmap(vPN_ImageOn)
                Me.Image = newBitMap
            End If

        End Set
    End Property
    Public Property PN_Text() As String
        Get
            Return vPN_Text
        End Get
        Set(ByVal Value As String)
            vPN_Text = Value
        End Set
    End Property
    Public Property PN_TextAlign() As ContentAlignment
        Get
            Return vPN_TextAlign
        End Get
        Set(ByVal Value As ContentAlignment)
            vPN_TextAlign = Value
        End Set
    End Property
    Public Property PN_TextColor() As Color
        Get
            Return vPN_TextColor
        End Get
        Set(ByVal Value As Color)
            vPN_TextColor = Value
        End Set
    End Property
    Public Property PN_ImageDisabled() As Image
        Get
            Return vPN_ImageDisabled
        End Get
        Set(ByVal Value As Image)
            vPN_ImageDisabled = Value
        End Set
    End Property
    Protected Overrides Sub OnEnabledChanged(ByVal mevent As EventArgs)
        MyBase.OnEnabledChanged(mevent)
        ' The disabled image is used only when it exists and the control is disabled. Otherwise
        ' the image follows the checked state: on when checked, off in every other case.
        If Not IsNothing(vPN_ImageDisabled) And Not Me.Enabled Then
            Dim newBitMap As New Bitmap(vPN_ImageDisabled)
            Me.Image = newBitMap
        Else
            'Restaura valor principal
            If Not IsNothing(vPN_ImageOn) And vPN_Checked Then
                Dim newBitMap As New Bitmap(vPN_ImageOn)
                Me.Image = newBitMap
            ElseIf Not IsNothing(vPN_ImageOff) Then
                Dim newBitMap As New Bitmap(vPN_ImageOff)
                Me.Image = newBitMap
            End If
        End If

    End Sub
    Public Property PN_ImageOn() As Image
        Get
            Return vPN_ImageOn
        End Get
        Set(ByVal Value As Image)
            vPN_ImageOn = Value
        End Set
    End Property
    Public Property PN_ImageOff() As Image
        Get
            Return vPN_ImageOff
        End Get
        Set(ByVal Value As Image)
            vPN_ImageOff = Value
        End Set
    End Property

    Protected Overrides Sub OnMouseMove(ByVal mevent As MouseEventArgs)
        MyBase.OnMouseMove(mevent)
        ' This runs even when unchecked, so hover shows the on image; OnMouseLeave undoes it.
        If Not IsNothing(vPN_ImageOn) And Me.Enabled Then
            Dim newBitMap As New Bitmap(vPN_ImageOn)
            Dim vImagemAnterior As Image = Me.Image
            Me.Image = newBitMap
            ' The replaced picture is released; PN_ImageOn and PN_ImageOff stay.
            If Not IsNothing(vImagemAnterior) AndAlso vImagemAnterior IsNot vPN_ImageOn AndAlso vImagemAnterior IsNot vPN_ImageOff Then vImagemAnterior.Dispose()
        End If
    End Sub
    Protected Overrides Sub OnMouseLeave(ByVal e As EventArgs)
        MyBase.OnMouseLeave(e)
        ' A checked control keeps its on image after the mouse leaves. A disabled control then
        ' gets its disabled image, which wins over the off image set just above.
        If Not IsNothing(vPN_ImageOff) And Not vPN_Checked Then
            Dim newBitMap As New Bitmap(vPN_ImageOff)
            Me.Image = newBitMap
        End If
        If Not Me.Enabled Then
            If Not IsNothing(vPN_ImageDisabled) And Not Me.Enabled Then
                Dim newBitMap As New Bitmap(vPN_ImageDisabled)
                Me.Image = newBitMap
            End If
        End If


    End Sub
    Protected Overrides Sub OnResize(ByVal e As EventArgs)
        MyBase.OnResize(e)
        ' Any resize shows the off image, whatever the checked or enabled state.
        If Not IsNothing(vPN_ImageOff) Then
            Dim newBitMap As New Bitmap(vPN_ImageOff)
            Me.Image = newBitMap
        End If
    End Sub
    ''' <summary>
    ''' With Focused and ShowFocusCues both False, no focus rectangle is drawn.
    ''' </summary>
    Public Overrides ReadOnly Property Focused() As Boolean
        Get
            Return False
        End Get
    End Property
    Protected Overrides ReadOnly Property ShowFocusCues() As Boolean
        Get
            Return False
        End Get
    End Property
    Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
        MyBase.OnGotFocus(e)

        If Me.Enabled Then
            ' Focus is passed forward to the next tab stop, searching nested controls and wrapping
            ' around, so keyboard focus never stays here.
            Me.Parent.SelectNextControl(Me, True, True, True, True)
        End If

    End Sub
    Private Sub InitializeComponent()
        ' PN_Picture
    End Sub

    Private Sub PN_Picture_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint
        Dim tFont As New Font("Comfortaa", 9, FontStyle.Bold, GraphicsUnit.Point)
        ' Three pixels are kept clear at the bottom: on a 40-pixel-high control, text is laid out
        ' in rows 0 to 36.
        Dim cell As New Rectangle(0, 0, Me.Width, Me.Height - 3)
        Dim flagsCell As TextFormatFlags = TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter Or TextFormatFlags.WordBreak
        ' Only BottomCenter changes the layout; every other alignment centers the text both ways.
        ' WordBreak wraps long captions.
        If PN_TextAlign = ContentAlignment.BottomCenter Then flagsCell = TextFormatFlags.Bottom Or TextFormatFlags.HorizontalCenter Or TextFormatFlags.WordBreak
        TextRenderer.DrawText(e.Graphics, PN_Text, tFont, cell, PN_TextColor, flagsCell)
        tFont.Dispose()
        If Not varPaint Then
            varPaint = True
            If Not IsNothing(vPN_ImageDisabled) And Not Me.Enabled Then
                Dim newBitMap As New Bitmap(vPN_ImageDisabled)
                Me.Image = newBitMap
            Else
                If Not IsNothing(vPN_ImageOn) And PN_Checked Then
                    Dim newBitMap As New Bitmap(vPN_ImageOn)
                    Me.Image = newBitMap
                End If
            End If


        End If
    End Sub

    Private Sub PN_Picture_Click(sender As Object, e As EventArgs) Handles Me.Click
        btnVirtual.Visible = True
        ' Focus goes to the inner button, not the picture box, whose OnGotFocus would pass it on.
        btnVirtual.Select()
    End Sub
End Class
