<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class ThemeTests
    <Fact>
    Public Sub StartShowsTheThemedMainWindow()
        ' The theme takes effect once Show runs: the form gets the dark back colour, and cmdApply
        ' gets a lighter one with white text.
        Using frm As New frmmain()
            frm.Show()
            Assert.Equal(Color.FromArgb(30, 35, 40), frm.BackColor)
            Dim apply As Control = frm.Controls("cmdApply")
            Assert.Equal(Color.FromArgb(64, 75, 86), apply.BackColor)
            Assert.Equal(Color.White, apply.ForeColor)
        End Using
    End Sub

    <Fact>
    Public Sub SetupFormMapsThemeBackgroundsAndKeepsOthers()
        Using frm As New Form()
            Dim dark As New Panel With {.BackColor = Color.FromArgb(26, 60, 117)}
            Dim other As New Panel With {.BackColor = Color.Red}
            frm.Controls.Add(dark)
            frm.Controls.Add(other)
            ' SetupForm replaces only back colours it recognises as theme colours: (26,60,117)
            ' becomes (10,15,20), and red is left alone.
            ThemeManager.SetupForm(frm)
            Assert.Equal(Color.FromArgb(10, 15, 20), dark.BackColor)
            Assert.Equal(Color.Red, other.BackColor)
        End Using
    End Sub

    <Fact>
    Public Sub FillThemeSelectsTheNamedThemeElseTheDefault()
        Dim cbo As New ComboBox()
        ThemeManager.FillTheme(cbo, "Blue")
        Assert.Equal(New Object() {"Blue", "Charcoal7", "Charcoal8"}, cbo.Items.Cast(Of Object)().ToArray())
        Assert.Equal("Blue", cbo.SelectedItem)
        ' Nothing and an unknown name both fall back to Charcoal8.
        ThemeManager.FillTheme(cbo, Nothing)
        Assert.Equal("Charcoal8", cbo.SelectedItem)
        ThemeManager.FillTheme(cbo, "Sepia")
        Assert.Equal("Charcoal8", cbo.SelectedItem)
    End Sub

    <Fact>
    Public Sub ButtonColoursAreBackColorBrightenedAndClamped()
        Dim b As New UIButton()
        ' The hover and pressed colours are the back colour scaled by 1.5, with each channel
        ' capped at 255. So (200,100,10) gives 300, 150 and 15, and 300 is cut to 255.
        Assert.Equal(Color.FromArgb(96, 112, 129), b.FlatAppearance.MouseOverBackColor)
        b.BackColor = Color.FromArgb(200, 100, 10)
        Assert.Equal(Color.FromArgb(255, 150, 15), b.FlatAppearance.MouseOverBackColor)
        Assert.Equal(Color.FromArgb(255, 150, 15), b.FlatAppearance.MouseDownBackColor)
        ' Setting black is overridden, and the fore colour stays white.
        b.ForeColor = Color.Black
        Assert.Equal(Color.White, b.ForeColor)
        b.Values.ExtraText = "second line"
        Assert.Equal("second line", b.ExtraText)
        ' Add raises each channel by the amount and caps it at 255: 250+55 and 200+55 both clip to
        ' 255, and 0 becomes 55.
        Assert.Equal(Color.FromArgb(255, 255, 55), UIFramework.Add(Color.FromArgb(250, 200, 0), 55))
    End Sub
End Class
