''' <summary>
''' Draws a flat button whose text is painted in white by its own code rather than by the base
''' Button. OnPaint has the base class paint background and image while the Text getter temporarily
''' returns an empty string. It then draws a one-pixel border and the text, and can split the face
''' to show ExtraText in a smaller font below. SetColor derives the border, hover and pressed
''' colours from the background, and several setters discard values so the flat look stays. The
''' wrapper classes are created fresh on each access and read or write straight through to the
''' owning button.
''' </summary>
Public Class UIButton
    Inherits Button

    ''' <summary>
    ''' True only while the base OnPaint runs; the Text getter checks it so the base class paints no
    ''' text of its own.
    ''' </summary>
    Private m_Painting As Boolean = False

    ''' <summary>
    ''' Scale applied to each RGB channel by SetColor. Changing it in a subclass affects only later
    ''' SetColor calls, not the colours set in the constructor.
    ''' </summary>
    Protected m_Multiplier As Single = 1.5F
    Protected m_BorderColor As Color

    Public Sub New()
        MyBase.New()

        ' Writes go to MyBase because this class's own FlatStyle and ForeColor setters discard
        ' values.
        MyBase.FlatStyle = FlatStyle.Flat
        MyBase.ForeColor = Color.White

        Me.FlatAppearance.BorderSize = 0

        ' Example: (64,75,86) gives border, hover and pressed colours of (96,112,129). 75 × 1.5 =
        ' 112.5 becomes 112 because VB's conversion to Integer rounds halves to even.
        SetColor(Color.FromArgb(64, 75, 86))
    End Sub

    ''' <summary>
    ''' Both the constructor and the BackColor setter pass through here, so the border, hover and
    ''' pressed colours stay in step with the background.
    ''' </summary>
    Protected Overridable Sub SetColor(ByVal c As Color)
        MyBase.BackColor = c
        m_BorderColor = UIFramework.Brighten(c, m_Multiplier)
        Me.FlatAppearance.MouseOverBackColor = UIFramework.Brighten(c, m_Multiplier)
        Me.FlatAppearance.MouseDownBackColor = UIFramework.Brighten(c, m_Multiplier)
    End Sub

    ''' <summary>
    ''' Overloads shadows the base property rather than overriding it. Assignments through a
    ''' UIButton reference are discarded, but a Button-typed reference still reaches the base
    ''' setter.
    ''' </summary>
    Public Overloads Property FlatStyle() As FlatStyle
        Get
            Return MyBase.FlatStyle
        End Get
        Set(ByVal value As FlatStyle)
            ' Do nothing
        End Set
    End Property

    Public Overrides Property BackColor() As Color
        Get
            Return MyBase.BackColor
        End Get
        Set(ByVal value As Color)
            SetColor(value)
        End Set
    End Property

    ''' <summary>
    ''' Writes are discarded; the text colour is fixed at white in DrawText either way.
    ''' </summary>
    Public Overrides Property ForeColor() As Color
        Get
            Return MyBase.ForeColor
        End Get
        Set(ByVal value As Color)
            ' Do nothing
        End Set
    End Property

    ''' <summary>
    ''' Always reads 0 and discards writes.
    ''' </summary>
    Public Property PaletteMode() As Integer
        Get
            Return 0
        End Get
        Set(ByVal value As Integer)
            ' Do nothing
        End Set
    End Property

    ''' <summary>
    ''' Each read returns a new, stateless wrapper bound to this button, so discarding it loses
    ''' nothing.
    ''' </summary>
    Public ReadOnly Property Values() As UIButtonValues
        Get
            Return New UIButtonValues(Me)
        End Get
    End Property

    Public ReadOnly Property StateCommon() As UIButtonState
        Get
            Return New UIButtonState(Me)
        End Get
    End Property

    Protected Overrides Sub OnPaint(ByVal pevent As System.Windows.Forms.PaintEventArgs)
        DrawBorderAndBackground(pevent)

        ' With ExtraText set, a 40-pixel-high button draws its main text in rows 0–19 and the
        ' extra text in rows 20–39.
        If (Not String.IsNullOrEmpty(m_ExtraText)) Then
            Dim r As Rectangle = Me.ClientRectangle
            r.Height = r.Height / 2
            DrawText(pevent.Graphics, r)

            r.Y += r.Height
            Using smallFont As New Font(FontFamily.GenericSansSerif, 8.25F, FontStyle.Regular)
                DrawText(pevent.Graphics, r, smallFont, m_ExtraText, True, Me.TextAlign)
            End Using
        Else
            DrawText(pevent.Graphics, Me.ClientRectangle)
        End If
    End Sub

    Protected Sub DrawBorderAndBackground(ByVal pevent As System.Windows.Forms.PaintEventArgs)
        ' Draw basic button requirements
        m_Painting = True
        ' The base class paints the background, image and focus cues; m_Painting makes it see
        ' empty text.
        MyBase.OnPaint(pevent)
        m_Painting = False

        ' Draw basic border
        Using p As New Pen(m_BorderColor)
            Dim r As Rectangle = Me.ClientRectangle
            ' DrawRectangle covers width+1 by height+1 pixels, so shrinking by one keeps the right
            ' and bottom edges inside the client area.
            r.Width -= 1
            r.Height -= 1
            pevent.Graphics.DrawRectangle(p, r)
        End Using
    End Sub

    ''' <summary>
    ''' Default text pass: the button's own font, text and TextAlign, with ClearType rendering.
    ''' </summary>
    Protected Overridable Sub DrawText(ByVal g As Graphics, ByVal c As Rectangle)
        DrawText(g, c, Me.Font, Me.Text, True, Me.TextAlign)
    End Sub

    Protected Sub DrawText(ByVal g As Graphics, ByVal c As Rectangle, _
                           ByVal f As Font, ByVal value As String, _
                           ByVal clearType As Boolean, ByVal align As ContentAlignment)
        ' Set the default rendering mode
        If clearType Then
            g.TextRenderingHint = Drawing.Text.TextRenderingHint.ClearTypeGridFit
        Else
            g.TextRenderingHint = Drawing.Text.TextRenderingHint.SingleBitPerPixelGridFit
        End If

        ' UseCompatibleTextRendering selects GDI+ DrawString; otherwise GDI TextRenderer draws.
        ' Both draw in white regardless of ForeColor.
        If Me.UseCompatibleTextRendering Then
            Using sf As New StringFormat
                Select Case align
                    Case ContentAlignment.TopCenter, ContentAlignment.MiddleCenter, ContentAlignment.BottomCenter
                        sf.Alignment = StringAlignment.Center
                    Case ContentAlignment.TopLeft, ContentAlignment.MiddleLeft, ContentAlignment.BottomLeft
                        sf.Alignment = StringAlignment.Near
                    Case Else
                        ' Case Else here covers the three Right alignments.
                        sf.Alignment = StringAlignment.Far
                End Select

                Select Case align
                    Case ContentAlignment.MiddleLeft, ContentAlignment.MiddleCenter, ContentAlignment.MiddleRight
                        sf.LineAlignment = StringAlignment.Center
                    Case ContentAlignment.BottomLeft, ContentAlignment.BottomCenter, ContentAlignment.BottomRight
                        sf.LineAlignment = StringAlignment.Far
                    Case Else
                        ' Case Else here covers the three Top alignments.
                        sf.LineAlignment = StringAlignment.Near
                End Select

                g.DrawString(value, f, Brushes.White, New RectangleF(c.X, c.Y, c.Width, c.Height), sf)
            End Using
        Else
            ' TextFormatFlags.Default is zero, meaning top-left, so OR-ing it in below changes
            ' nothing.
            Dim tff As TextFormatFlags = TextFormatFlags.Default

            Select Case align
                Case ContentAlignment.TopCenter, ContentAlignment.MiddleCenter, ContentAlignment.BottomCenter
                    tff = tff Or TextFormatFlags.HorizontalCenter
                Case ContentAlignment.TopLeft, ContentAlignment.MiddleLeft, ContentAlignment.BottomLeft
                    tff = tff Or TextFormatFlags.Default
                Case Else
                    tff = tff Or TextFormatFlags.Right
            End Select

            Select Case align
                Case ContentAlignment.MiddleLeft, ContentAlignment.MiddleCenter, ContentAlignment.MiddleRight
                    tff = tff Or TextFormatFlags.VerticalCenter
                Case ContentAlignment.BottomLeft, ContentAlignment.BottomCenter, ContentAlignment.BottomRight
                    tff = tff Or TextFormatFlags.Bottom
                Case Else
                    tff = tff Or TextFormatFlags.Default
            End Select

            If Not Me.Image Is Nothing Then
                ' Only this TextRenderer branch moves the text 32 pixels right when an image is
                ' set.
                c.X += 32
                c.Width -= 32
            End If

            TextRenderer.DrawText(g, value, f, c, Color.White, tff)
        End If
    End Sub

    Private m_ExtraText As String

    Public Overrides Property Text() As String
        Get
            ' Empty only during the base paint. Other callers, including the wrappers, see the
            ' real text.
            If m_Painting Then
                Return ""
            Else
                Return MyBase.Text
            End If
        End Get
        Set(ByVal value As String)
            MyBase.Text = value
        End Set
    End Property

    Public Property ExtraText() As String
        Get
            Return m_ExtraText
        End Get
        Set(ByVal value As String)
            m_ExtraText = value
            ' Repaints because OnPaint decides its layout from ExtraText.
            Me.Invalidate()
        End Set
    End Property
End Class

Public Enum PaletteMode
    None
End Enum

''' <summary>
''' Base for the wrappers: keeps the button they forward to.
''' </summary>
Public Class UIButtonProperty
    Protected m_Button As UIButton

    Public Sub New(ByVal b As UIButton)
        m_Button = b
    End Sub
End Class

Public Class UIButtonValues
    Inherits UIButtonProperty

    Public Sub New(ByVal b As UIButton)
        MyBase.New(b)
    End Sub

    Public Property Text() As String
        Get
            Return m_Button.Text
        End Get
        Set(ByVal value As String)
            m_Button.Text = value
        End Set
    End Property

    Public Property ExtraText() As String
        Get
            Return m_Button.ExtraText
        End Get
        Set(ByVal value As String)
            m_Button.ExtraText = value
        End Set
    End Property

    Public Property Image() As Image
        Get
            Return m_Button.Image
        End Get
        Set(ByVal value As Image)
            m_Button.Image = value
        End Set
    End Property

    ''' <summary>
    ''' Description and Heading always read empty and discard writes.
    ''' </summary>
    Public Property Description() As String
        Get
            Return ""
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

    Public Property Heading() As String
        Get
            Return ""
        End Get
        Set(ByVal value As String)
            ' Do nothing
        End Set
    End Property

End Class

Public Class UIButtonState
    Inherits UIButtonProperty

    Public Sub New(ByVal b As UIButton)
        MyBase.New(b)
    End Sub

    ''' <summary>
    ''' Chained access such as StateCommon.Content.ShortText.Font ends at the button's own Font.
    ''' </summary>
    Public ReadOnly Property Content() As UIButtonContent
        Get
            Return New UIButtonContent(m_Button)
        End Get
    End Property

    Public ReadOnly Property Back() As UIButtonValues
        Get
            ' Returns the same kind of wrapper as UIButton.Values, so both paths edit the same
            ' button properties.
            Return New UIButtonValues(m_Button)
        End Get
    End Property

End Class

Public Class UIButtonContent
    Inherits UIButtonProperty

    Public Sub New(ByVal b As UIButton)
        MyBase.New(b)
    End Sub

    Public ReadOnly Property ShortText() As UIButtonShortText
        Get
            Return New UIButtonShortText(m_Button)
        End Get
    End Property

End Class

Public Class UIButtonShortText
    Inherits UIButtonProperty

    Public Sub New(ByVal b As UIButton)
        MyBase.New(b)
    End Sub

    Public Property Font() As Font
        Get
            Return m_Button.Font
        End Get
        Set(ByVal value As Font)
            m_Button.Font = value
        End Set
    End Property

    Public Property Trim() As Integer
        Get
            ' Always reads 0 and discards writes.
            Return 0
        End Get
        Set(ByVal value As Integer)
            ' Do nothing
        End Set
    End Property
End Class
