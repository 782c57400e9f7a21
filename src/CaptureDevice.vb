''' <summary>
''' Abstract base for a selectable capture device. It stores the display name that a combo box shows
''' through ToString, and leaves listing and applying profiles to subclasses. Fill loads the
''' DeckLink device list into a combo box and selects the first entry when nothing is selected.
''' </summary>
Public MustInherit Class CaptureDevice
  Private m_DisplayName As String
  Public MustOverride Sub FillProfiles(ByVal cbo As ComboBox)
  Public MustOverride Sub SetProfile(ByVal szName As String)
  Public Sub New(ByVal szName As String)
    m_DisplayName = szName
  End Sub
  Public Overrides Function ToString() As String
    Return m_DisplayName
  End Function
  Public ReadOnly Property DisplayName() As String
    Get
      Return m_DisplayName
    End Get
  End Property
  Public Shared Sub Fill(ByVal cbo As ComboBox)
    cbo.Items.Clear()
    Dim devices() As CaptureDevice = DecklinkDevice.GetDevices()
    For Each dev As CaptureDevice In devices
      cbo.Items.Add(dev)
    Next
    If (cbo.SelectedIndex = -1) And (cbo.Items.Count > 0) Then
      cbo.SelectedIndex = 0
    End If
  End Sub
End Class
