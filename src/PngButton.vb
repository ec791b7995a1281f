''' <summary>
''' Image button: shows CBtnzhengchang after the pointer leaves, CBtnjinru on enter and after
''' release, and CBtnanxia while pressed.
''' </summary>
Public Class PngButton
    ''' <summary>
    ''' The three state images are held here; the mouse handlers only copy one of them into
    ''' BackgroundImage, so a state left as Nothing shows no background image while in that state.
    ''' </summary>
    Private zhengchang As Image
    Private jinru As Image
    Private anxia As Image
    Private strText As String = ""
    Private txtColor As Color = Color.White
    ''' <summary>
    ''' Used as the alpha channel in Paint, so it must lie in 0 to 255; the setter accepts any
    ''' value, and a value out of range fails only when Paint calls Color.FromArgb.
    ''' </summary>
    Private txtAlpha As Integer = 255
    Public Sub New()
        ' 此调用是必要的。
        InitializeComponent()
    End Sub
#Region "正常属性事件"
    ''' <summary>
    ''' Setting an image only stores it. BackgroundImage changes on the next mouse event, so the
    ''' first image must also be set as BackgroundImage.
    ''' </summary>
    Public Property CBtnzhengchang() As Image
        Get
            Return zhengchang
        End Get
        Set(value As Image)
            zhengchang = value
            ' Refresh repaints the control but does not swap BackgroundImage, so changing the
            ' image for the current state is not shown until the next mouse event.
            Refresh()
        End Set
    End Property

    Public Property CBtnjinru() As Image
        Get
            Return jinru
        End Get
        Set(value As Image)
            jinru = value
            Refresh()
        End Set
    End Property

    Public Property CBtnanxia() As Image
        Get
            Return anxia
        End Get
        Set(value As Image)
            anxia = value
            Refresh()
        End Set
    End Property
#End Region
#Region "按钮上文字属性事件"
    Public Property CBtnButtonText() As String
        Get
            Return strText
        End Get
        Set(value As String)
            strText = value
            ' Repainting here makes the new text appear at once, since text is drawn only in
            ' Paint.
            Refresh()
        End Set
    End Property

    Public Property CBtnTextColor() As Color
        Get
            Return txtColor
        End Get
        Set(value As System.Drawing.Color)
            txtColor = value
            Refresh()
        End Set
    End Property

    Public Property CBtnTextAlpha() As Integer
        Get
            Return txtAlpha
        End Get
        Set(value As Integer)
            txtAlpha = value
            Refresh()
        End Set
    End Property
#End Region
#Region "事件函数"
    Private Sub PngButton_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        BackgroundImage = CBtnanxia
    End Sub
    Private Sub PngButton_MouseEnter(sender As Object, e As System.EventArgs) Handles Me.MouseEnter
        BackgroundImage = CBtnjinru
    End Sub
    Private Sub PngButton_MouseLeave(sender As Object, e As System.EventArgs) Handles Me.MouseLeave
        BackgroundImage = CBtnzhengchang
    End Sub
    ''' <summary>
    ''' Release returns to CBtnjinru; only MouseLeave restores CBtnzhengchang.
    ''' </summary>
    Private Sub PngButton_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        BackgroundImage = CBtnjinru
    End Sub
    ''' <summary>
    ''' The background image is painted before this handler runs, so the text is drawn on top of
    ''' whichever state image is current.
    ''' </summary>
    Private Sub PngButton_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        Dim sf As New StringFormat With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center}
        ' FromArgb swaps in CBtnTextAlpha for the colour's own alpha: alpha 128 with White gives
        ' half-transparent white.
        Using b As New SolidBrush(Color.FromArgb(CBtnTextAlpha, CBtnTextColor))
            ' The string is centred in both directions within the client area; an empty string
            ' draws nothing.
            e.Graphics.DrawString(CBtnButtonText, Font, b, ClientRectangle, sf)
        End Using
    End Sub
#End Region

End Class
