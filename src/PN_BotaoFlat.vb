''' <summary>
''' A flat Button that swaps between two pictures: PN_ImageOn while the mouse moves over it and
''' PN_ImageOff when the mouse leaves, or when it resizes with a transparent, borderless look. Each
''' swap scales a copy of the stored picture and assigns it. It then frees the previously shown copy
''' through LiberaImagem, so the two stored originals are never disposed or altered. The button
''' reports that it is never focused and draws no focus cues. When it gets focus, it hands focus on
''' to the next control.
''' </summary>
Public Class PN_BotaoFlat
    Inherits Button

    Private vPN_ImageOff As Image
    Private vPN_ImageOn As Image
    Public Sub New()
        MyBase.New()
        Me.FlatStyle = Windows.Forms.FlatStyle.Flat
        Me.AutoSize = False
    End Sub

    Public Property PN_ImageOn() As Image
        Get
            Return vPN_ImageOn
        End Get
        Set(ByVal value As Image)
            vPN_ImageOn = value
        End Set
    End Property
    Public Property PN_ImageOff() As Image
        Get
            Return vPN_ImageOff
        End Get
        Set(ByVal value As Image)
            vPN_ImageOff = value
        End Set
    End Property

    Protected Overrides Sub OnMouseMove(ByVal mevent As System.Windows.Forms.MouseEventArgs)
        MyBase.OnMouseMove(mevent)
        If IsNothing(vPN_ImageOn) = False Then
            ' Works from a copy, so the stored picture is never the one resized or freed.
            Dim oBitMaptemp As New Bitmap(vPN_ImageOn)
            Dim vImagemAnterior As Image = Me.Image
            If (Me.FlatAppearance.BorderSize = 0) Then

                ' Without a border, the picture fills the button less one pixel each side: a
                ' 100x30 button gets a 98x28 image.
                Dim oBitMap As New Bitmap(oBitMaptemp, Me.Size.Width - 2, Me.Size.Height - 2)
                Me.Image = oBitMap
            Else
                ' With a border, the new picture takes the size of the image already shown, so an
                ' Image must be set before this runs.
                Dim oBitMap As New Bitmap(oBitMaptemp, Me.Image.Size.Width, Me.Image.Size.Height)
                Me.Image = oBitMap
            End If
            oBitMaptemp.Dispose()
            ' Freed only after the new image is assigned, so the button never holds a disposed
            ' picture.
            LiberaImagem(vImagemAnterior)
        End If
    End Sub
    Protected Overrides Sub OnMouseLeave(e As System.EventArgs)
        MyBase.OnMouseLeave(e)
        If IsNothing(vPN_ImageOff) = False Then
            Dim oBitMaptemp As New Bitmap(vPN_ImageOff)
            Dim vImagemAnterior As Image = Me.Image
            If (Me.FlatAppearance.BorderSize = 0) Then
                Dim oBitMap As New Bitmap(oBitMaptemp, Me.Size.Width - 2, Me.Size.Height - 2)
                Me.Image = oBitMap
            Else
                Dim oBitMap As New Bitmap(oBitMaptemp, Me.Image.Size.Width, Me.Image.Size.Height)
                Me.Image = oBitMap
            End If
            oBitMaptemp.Dispose()
            LiberaImagem(vImagemAnterior)
        End If
    End Sub
    Protected Overrides Sub OnResize(e As System.EventArgs)
        MyBase.OnResize(e)
        ' Rescales on resize only when the background is transparent, the border is zero and
        ' PN_ImageOff is set.
        If Me.BackColor <> Color.Transparent Then
            Return
        End If
        If Me.FlatAppearance.BorderSize <> 0 Then
            Return
        End If
        If IsNothing(vPN_ImageOff) Then
            Return
        End If
        Dim bmp As New Bitmap(vPN_ImageOff)
        Dim vImagemAnterior As Image = Me.Image
        Dim newBmp As New Bitmap(bmp, Me.Width - 2, Me.Height - 2)
        Me.Image = newBmp
        bmp.Dispose()
        LiberaImagem(vImagemAnterior)
    End Sub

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
    Protected Overrides Sub OnGotFocus(e As System.EventArgs)
        MyBase.OnGotFocus(e)
        If (Me.Enabled) Then
            ' Passes focus forward through tab stops, including nested controls and wrapping at
            ' the end, so the button never keeps it; this needs a Parent.
            Me.Parent.SelectNextControl(Me, True, True, True, True)
        End If
    End Sub

    ''' <summary>
    ''' Releases a picture the button no longer shows, unless it is PN_ImageOn or PN_ImageOff,
    ''' which are only ever copied.
    ''' </summary>
    Private Sub LiberaImagem(vImagem As Image)
        If Not IsNothing(vImagem) AndAlso vImagem IsNot vPN_ImageOn AndAlso vImagem IsNot vPN_ImageOff Then vImagem.Dispose()
    End Sub

    Private Sub InitializeComponent()

    End Sub
End Class
