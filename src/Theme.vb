''' <summary>
''' Holds named colour palettes and recolours Windows Forms controls to the default palette.
''' ThemeManager's shared constructor builds the Blue, Charcoal7 and Charcoal8 themes and makes
''' Charcoal8 the default that the Theme property returns. SetupForm first walks the control tree to
''' collect controls of the listed types. It then rewrites backgrounds that match any registered
''' theme's background colours, so a form designed in one palette switches to the matching shade of
''' the default palette. FillTheme lists the theme names in a combo box and falls back to the
''' default name when the requested one is absent.
''' </summary>
Public Class Theme
    Public Name As String
    Public LightSmall As Color
    ''' <summary>
    ''' Light is the background SetupForm gives to plain buttons.
    ''' </summary>
    Public Light As Color
    Public Dark As Color
    ''' <summary>
    ''' LightBackground and DarkBackground serve as match keys and as replacement values when
    ''' SetupForm recolours containers and text boxes.
    ''' </summary>
    Public LightBackground As Color
    Public DarkBackground As Color
    Private m_Flat As Boolean = False

    Sub New(ByVal n As String, _
            ByVal ls As Color, _
            ByVal l As Color, _
            ByVal d As Color, _
            ByVal lb As Color, _
            ByVal db As Color, _
            ByVal flat As Boolean)
        Name = n
        LightSmall = ls
        Light = l
        Dark = d
        LightBackground = lb
        DarkBackground = db
        m_Flat = flat
    End Sub

End Class

Public Class ThemeManager
    ''' <summary>
    ''' Themes are kept in registration order. SetupForm and FillTheme scan in this order, so the
    ''' first theme whose colour matches wins.
    ''' </summary>
    Private Shared m_Themes As New List(Of Theme)
    Private Shared m_DefaultTheme As Theme

    ''' <summary>
    ''' Runs once before any shared member of ThemeManager is used, so m_Themes and m_DefaultTheme
    ''' are filled before SetupForm, Theme or FillTheme read them.
    ''' </summary>
    Shared Sub New()
        ' Add standard themes to the collection
        Dim Blue As New Theme("Blue", Color.SteelBlue, Color.DodgerBlue, Color.FromArgb(26, 60, 117), Color.FromArgb(40, 81, 155), Color.FromArgb(26, 60, 117), False)
        m_Themes.Add(Blue)
        Dim Charcoal7 As New Theme("Charcoal7", Color.FromArgb(30, 35, 40), Color.FromArgb(30, 35, 40), Color.FromArgb(10, 15, 20), Color.FromArgb(30, 35, 40), Color.FromArgb(10, 15, 20), False)
        m_Themes.Add(Charcoal7)
        Dim Charcoal8 As New Theme("Charcoal8", Color.FromArgb(30, 35, 40), Color.FromArgb(64, 75, 86), Color.FromArgb(41, 48, 56), Color.FromArgb(30, 35, 40), Color.FromArgb(10, 15, 20), True)
        m_Themes.Add(Charcoal8)
        m_DefaultTheme = Charcoal8
    End Sub

    ''' <summary>
    ''' Fill a list with all theme controls
    ''' </summary>
    ''' <param name="l">List to fill & return</param>
    ''' <param name="parent">The Parent control whos children we parse</param>
    Private Shared Sub _GetAllThemeControls(ByVal l As List(Of Control), ByVal parent As Control)
        For Each c As Control In parent.Controls
            If (Not c Is Nothing) Then
                ' This is an exact type match, so a subclass such as FlowLayoutPanel is not
                ' collected, although its children still are.
                If c.GetType.Equals(GetType(UIButton)) = True _
                Or c.GetType.Equals(GetType(Panel)) = True _
                Or c.GetType.Equals(GetType(TableLayoutPanel)) = True _
                Or c.GetType.Equals(GetType(SplitContainer)) = True _
                Or c.GetType.Equals(GetType(Button)) = True _
                Or c.GetType.Equals(GetType(TextBox)) = True _
                Or c.GetType.Equals(GetType(ToolStrip)) = True _
                Then
                    l.Add(c)
                End If
                ' Recurses into every child whether or not it was collected, so controls nested
                ' inside other controls are still found, in depth-first pre-order.
                _GetAllThemeControls(l, c)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Apply theming to a form
    ''' </summary>
    ''' <param name="frm">Form to theme</param>
    Public Shared Sub SetupForm(ByVal frm As Form)
        ' Only the form's light background is remapped; a form whose background matches a dark
        ' background keeps its colour.
        For Each t As Theme In m_Themes
            If frm.BackColor = t.LightBackground Then
                frm.BackColor = Theme.LightBackground
                Exit For
            End If
        Next
        ' Get all "Themeable" controls
        Dim allControls As New List(Of Control)
        _GetAllThemeControls(allControls, frm)
        For Each c As Control In allControls
            ' Backgrounds on Containers
            If TypeOf c Is Panel _
            Or TypeOf c Is TableLayoutPanel _
            Or TypeOf c Is SplitContainer _
            Or TypeOf c Is TextBox Then
                For Each t As Theme In m_Themes
                    ' System.Drawing.Color equality also compares whether a colour is named, so a
                    ' control set to a named colour does not match an ARGB value with the same
                    ' components.
                    If c.BackColor = t.LightBackground Then
                        c.BackColor = Theme.LightBackground
                        Exit For
                    ElseIf c.BackColor = t.DarkBackground Then
                        c.BackColor = Theme.DarkBackground
                        Exit For
                    End If
                Next
            ElseIf TypeOf c Is Button Then
                ' Buttons
                If c.Parent Is Nothing _
                OrElse c.Parent.BackColor <> Color.White _
                And c.Parent.BackColor <> SystemColors.Window _
                And c.Parent.BackColor <> SystemColors.Control _
                And c.Parent.BackColor <> Color.Transparent Then
                    ' And binds tighter than OrElse, so this runs when there is no parent or the
                    ' parent's background is none of the four colours. A UIButton routes this
                    ' BackColor write through SetColor and ignores the ForeColor write.
                    c.BackColor = Theme.Light
                    c.ForeColor = Color.White
                End If
            ElseIf TypeOf c Is ToolStrip Then
                ' Tool strips are set to black whatever the theme.
                c.BackColor = Color.Black
            End If
        Next
    End Sub

    ''' <summary>
    ''' The default theme used for new controls
    ''' </summary>
    Public Shared ReadOnly Property Theme() As Theme
        Get
            ' Returns Charcoal8, because the shared constructor is the only code shown that
            ' assigns m_DefaultTheme.
            Return m_DefaultTheme
        End Get
    End Property

    Public Shared Sub FillTheme(ByVal cbo As ComboBox, ByVal selected As String)
        ' Clearing first lets the method run again without duplicating names.
        cbo.Items.Clear()
        For Each t As Theme In ThemeManager.m_Themes
            cbo.Items.Add(t.Name)
            If selected = t.Name Then
                cbo.SelectedItem = t.Name
            End If
        Next
        ' Example: selected = "Green" matches no name, so SelectedIndex stays -1 and "Charcoal8"
        ' is selected instead.
        If cbo.SelectedIndex < 0 Then
            cbo.SelectedItem = ThemeManager.m_DefaultTheme.Name
        End If
    End Sub

End Class
