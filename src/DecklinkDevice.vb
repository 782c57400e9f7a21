' Adapts DeckLink cards to CaptureDevice. GetDevices wraps one instance per card the driver
' iterator yields. Profiles work only when a card's COM object also exposes
' IDeckLinkProfileManager. FillProfiles writes friendly names into the combo box, and SetProfile
' maps a chosen name back to an ID and activates it, so the two private name maps must stay in
' step.
Imports Decklink
Imports Decklink.BMDProfileID
Imports System.Runtime.InteropServices
''' <summary>
''' Wraps one DeckLink card for the device list; it keeps the COM object for the life
''' of this instance and never releases it.
''' </summary>
Public Class DecklinkDevice
  Inherits CaptureDevice
  Private m_Device As IDeckLink
  Public Sub New(ByVal dev As IDeckLink)
    ' The name is read before m_Device is set because MyBase.New must come first, which is why
    ' GetDisplayName is Shared.
    MyBase.New(GetDisplayName(dev))
    m_Device = dev
  End Sub
  Public ReadOnly Property Device() As IDeckLink
    Get
      Return m_Device
    End Get
  End Property
  Private Shared Function GetDisplayName(ByVal dev As IDeckLink) As String
    Dim Name As String = "Unknown"
    dev.GetDisplayName(Name)
    Return Name
  End Function

  Public Shared Function GetDevices() As CaptureDevice()
    Dim Devices As New System.Collections.Generic.List(Of CaptureDevice)
    Try
      Dim DeckLinkIterator As CDeckLinkIterator = New CDeckLinkIterator
      Try
        ' Next gives a nonzero status or a null device once the cards run out, and either ends the
        ' loop.
        Do While True
          Dim res As Integer
          Dim deckLinkDev As IDeckLink = Nothing
          res = DeckLinkIterator.Next(deckLinkDev)
          If (res <> 0) Or (deckLinkDev Is Nothing) Then
            Exit Do
          End If
          Devices.Add(New DecklinkDevice(deckLinkDev))
        Loop
      Finally
        ' The iterator is released even if a wrapper constructor throws. The outer Catch then
        ' swallows the exception, so callers get the cards collected so far, possibly an empty
        ' array.
        Marshal.ReleaseComObject(DeckLinkIterator)
      End Try
    Catch e As Exception
    End Try
    Return Devices.ToArray
  End Function
  Public Overrides Sub SetProfile(ByVal szName As String)
    ' Cards without the profile manager interface are left unchanged, and the call returns without
    ' error.
    If TypeOf m_Device Is IDeckLinkProfileManager Then
      Dim manager As IDeckLinkProfileManager = m_Device
      ' An unrecognised name maps to the one-sub-device half-duplex ID rather than failing.
      Dim p As BMDProfileID = FriendlyNameToProfileID(szName)
      Dim profile As IDecklinkProfile = Nothing
      manager.GetProfile(p, profile)
      If (profile IsNot Nothing) Then
        Try
          Dim res As Integer = profile.SetActive()
          ' Status 0 returns; any other status is reported, for example 1 gives "Could not apply
          ' Profile: 1". Finally releases the profile on both paths.
          If res = 0 Then
            Return
          End If
          Throw New Exception("Could not apply Profile: " & res)
        Finally
          Marshal.ReleaseComObject(profile)
        End Try
      Else
        Throw New Exception("Profile not found")
      End If
    End If
  End Sub
  Private Function ProfileIDToFriendlyName(ByVal p As Decklink.BMDProfileID) As String
    Select Case p
      Case BMDProfileID.bmdProfileFourSubDevicesHalfDuplex
        Return "4 Channels Half Duplex"
      Case BMDProfileID.bmdProfileOneSubDeviceFullDuplex
        Return "1 Channel Full Duplex"
      Case BMDProfileID.bmdProfileOneSubDeviceHalfDuplex
        Return "1 Channel Half Duplex"
      Case BMDProfileID.bmdProfileTwoSubDevicesFullDuplex
        Return "2 Channels Full Duplex"
      Case BMDProfileID.bmdProfileTwoSubDevicesHalfDuplex
        Return "2 Channels Half Duplex"
    End Select
    Return "Unknown"
  End Function
  Private Function FriendlyNameToProfileID(ByVal s As String) As BMDProfileID
    Select Case s
      Case "4 Channels Half Duplex" : Return BMDProfileID.bmdProfileFourSubDevicesHalfDuplex
      Case "1 Channel Full Duplex" : Return BMDProfileID.bmdProfileOneSubDeviceFullDuplex
      Case "1 Channel Half Duplex" : Return BMDProfileID.bmdProfileOneSubDeviceHalfDuplex
      Case "2 Channels Full Duplex" : Return BMDProfileID.bmdProfileTwoSubDevicesFullDuplex
      Case "2 Channels Half Duplex" : Return BMDProfileID.bmdProfileTwoSubDevicesHalfDuplex
    End Select
    Return BMDProfileID.bmdProfileOneSubDeviceHalfDuplex
  End Function
  Public Overrides Sub FillProfiles(ByVal cbo As System.Windows.Forms.ComboBox)
    cbo.Items.Clear()
    If TypeOf m_Device Is IDeckLinkProfileManager Then
      Dim manager As IDeckLinkProfileManager = m_Device
      Dim iter As IDeckLinkProfileIterator = Nothing
      manager.GetProfiles(iter)
      If iter IsNot Nothing Then
        Try
          Do While True
            Dim profile As IDecklinkProfile = Nothing
            iter.Next(profile)
            If (profile Is Nothing) Then
              Exit Do
            End If
            Try
              Dim attributes As IDeckLinkProfileAttributes = profile
              Dim id As Long = 0
              attributes.GetInt(BMDDeckLinkAttributeID.BMDDeckLinkProfileID, id)
              ' The 64-bit attribute is narrowed with CInt, which throws for values outside
              ' Integer range.
              Dim p As BMDProfileID = CInt(id)
              ' IDs without a case appear as "Unknown".
              cbo.Items.Add(ProfileIDToFriendlyName(p))
              Dim activeFlag As Boolean = False
              profile.IsActive(activeFlag)
              If activeFlag Then
                ' This selects the item just added, so the active profile is preselected; if no
                ' profile is active, the earlier Clear leaves no selection.
                cbo.SelectedIndex = cbo.Items.Count - 1
              End If
            Finally
              ' Each profile is released right after use, even when an attribute call throws.
              Marshal.ReleaseComObject(profile)
            End Try
          Loop
        Finally
          Marshal.ReleaseComObject(iter)
        End Try
      End If
    End If
  End Sub
End Class
