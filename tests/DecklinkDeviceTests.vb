''' <summary>
''' Runs against the DeckLink driver's stand-in (stubs/decklink), which reads the cards from the
''' file that DECKLINK_CARDS names.
''' </summary>
Public Class DecklinkDeviceTests
    ''' <summary>
    ''' Writes each argument as one line of a new temporary file and points DECKLINK_CARDS at it.
    ''' The variable is process-wide, so every later device lookup in the run reads this file until
    ''' the next call.
    ''' </summary>
    Private Shared Sub Cards(ByVal ParamArray lines() As String)
        Dim file As String = Path.GetTempFileName()
        System.IO.File.WriteAllLines(file, lines)
        Environment.SetEnvironmentVariable("DECKLINK_CARDS", file)
    End Sub

    Private Shared Function Profiles(ByVal dev As CaptureDevice) As ComboBox
        Dim cbo As New ComboBox()
        dev.FillProfiles(cbo)
        Return cbo
    End Function

    <Fact>
    Public Sub FillListsTheCardsInOrderWithTheFirstSelected()
        ' The comment line and the blank line produce no card, and the "*" after a profile code is
        ' not part of the card's name.
        Cards("# two cards", "Card A: 1dfd*", "", "Card B")
        Dim cbo As New ComboBox()
        CaptureDevice.Fill(cbo)
        Assert.Equal(New String() {"Card A", "Card B"}, cbo.Items.Cast(Of Object)().Select(Function(d) d.ToString()).ToArray())
        Assert.Equal(0, cbo.SelectedIndex)
    End Sub

    <Fact>
    Public Sub FillProfilesNamesTheProfilesAndSelectsTheActiveOne()
        ' The codes are listed in order under their display names, and 4dfd shows as "Unknown".
        ' The starred code is the one selected.
        Cards("Card A: 1dfd 1dhd 2dfd 2dhd* 4dhd 4dfd")
        Dim cbo As ComboBox = Profiles(DecklinkDevice.GetDevices()(0))
        Assert.Equal(New Object() {"1 Channel Full Duplex", "1 Channel Half Duplex", "2 Channels Full Duplex",
                                   "2 Channels Half Duplex", "4 Channels Half Duplex", "Unknown"}, cbo.Items.Cast(Of Object)().ToArray())
        Assert.Equal("2 Channels Half Duplex", cbo.SelectedItem)
    End Sub

    <Fact>
    Public Sub SetProfileMakesItTheActiveOne()
        Cards("Card A: 1dfd* 2dfd")
        ' A fresh GetDevices call reads the change back, which shows it outlives the device object
        ' that made it.
        DecklinkDevice.GetDevices()(0).SetProfile("2 Channels Full Duplex")
        Assert.Equal("2 Channels Full Duplex", Profiles(DecklinkDevice.GetDevices()(0)).SelectedItem)
    End Sub

    <Fact>
    Public Sub RefusedMissingAndUnsupportedProfilesAndNoCards()
        ' A "!" after a code marks a profile the card refuses to apply, and Card B has no profiles
        ' at all.
        Cards("Card A: 1dfd* 2dfd!", "Card B")
        Dim devices() As CaptureDevice = DecklinkDevice.GetDevices()
        Dim refused As Exception = Assert.ThrowsAny(Of Exception)(Sub() devices(0).SetProfile("2 Channels Full Duplex"))
        Assert.Equal("Could not apply Profile: -2147024891", refused.Message)
        Dim missing As Exception = Assert.ThrowsAny(Of Exception)(Sub() devices(0).SetProfile("Unknown"))
        Assert.Equal("Profile not found", missing.Message)
        ' Neither failed call changed the active profile.
        Assert.Equal("1 Channel Full Duplex", Profiles(DecklinkDevice.GetDevices()(0)).SelectedItem)

        Assert.Empty(Profiles(devices(1)).Items)
        ' On a card with no profiles, setting one raises nothing.
        devices(1).SetProfile("1 Channel Full Duplex")

        ' With no arguments the file is empty, so Fill adds no items.
        Cards()
        Dim cbo As New ComboBox()
        CaptureDevice.Fill(cbo)
        Assert.Empty(cbo.Items)
    End Sub
End Class
