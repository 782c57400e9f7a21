Imports System.Runtime.InteropServices

Namespace Global.Decklink

''' <summary>
''' FOURCC encoded 4 byte IDs to select configurable attributes of type boolean,
''' int64_t or double via the IDeckLinkAttributes interface.
''' </summary>
Public Enum BMDDeckLinkAttributeID
    ''' <summary>
    ''' Attribute IDs cross COM as plain 32-bit integers, so each value must equal the driver's
    ''' own number exactly. The quoted four characters are the same bytes, high byte first.
    ''' Renaming a member is harmless; changing its value is not.
    ''' </summary>
    BMDDeckLinkProfileID = &H70726964       ' 'prid'
End Enum

''' <summary>
''' Returns the ID for a given profile.
''' </summary>
Public Enum BMDProfileID
    ''' <summary>
    ''' These values are passed by value to IDeckLinkProfileManager.GetProfile, so like the
    ''' attribute IDs they must match the driver's numbers exactly. Each name gives how many
    ''' sub-devices the card is split into and whether they run full or half duplex.
    ''' </summary>
    bmdProfileOneSubDeviceFullDuplex = &H31646664 ' '1dfd'
    bmdProfileOneSubDeviceHalfDuplex = &H31646864 ' '1dhd'
    bmdProfileTwoSubDevicesFullDuplex = &H32646664 ' '2dfd'
    bmdProfileTwoSubDevicesHalfDuplex = &H32646864 ' '2dhd'
    ''' <summary>
    ''' Four sub-devices appear here only as half duplex. This enum has no four-device full
    ''' duplex ID.
    ''' </summary>
    bmdProfileFourSubDevicesHalfDuplex = &H34646864 ' '4dhd'
End Enum

''' <summary>
''' IDeckLink provides basic information strings like the model name or logical label
''' and allows querying of supported video output modes.
''' Each physical DeckLink device in the system will have an implementation of
''' IDeckLink. Audio and video frame playout and capture is controlled by other
''' interface instances associated with this interface.
''' Use the IDeckLinkIterator interface to find all of the IDeckLink interfaces for the
''' attached devices.
''' </summary>
<ComImport(), Guid("C418FBDD-0587-48ED-8FE5-640F0A14AF91"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)> _
Public Interface IDeckLink
    ''' <summary>
    ''' A device model name is a string identifying the design of the physical hardware.
    ''' </summary>
    <PreserveSig()> _
    Function GetModelName(<Out(), MarshalAs(UnmanagedType.BStr)> ByRef modelName As String) As Integer

    ''' <summary>
    ''' The device display name is a UTF-8 string which represents a label assigned
    ''' to a particular DeckLink device. This string will be used in the
    ''' Blackmagic Control Center application. This is used in the System Preferences
    ''' panel on OSX, for example.
    ''' If only one device is present the user may not have assigned a device label.
    ''' In this case, the display name on OS X will be returned as "DeckLink" in the System Preferences panel.
    ''' </summary>
    <PreserveSig()> _
    Function GetDisplayName(<Out(), MarshalAs(UnmanagedType.BStr)> ByRef displayName As String) As Integer
End Interface

''' <summary>
''' IDeckLinkIterator is used to enumerate the list of attached DeckLink devices.
''' To create an instance of IDeckLinkIterator use
''' Windows: CoCreateInstance()
''' MacOS: CreateDeckLinkIteratorInstance()
''' On Windows, the API uses reference counting to manage the lifetime of the
''' API interfaces. On MacOS, reference counting is handled using AddRef and Release
''' in the normal way for Cocoa APIs.
''' See the SDK documentation for sample code.
''' </summary>
<ComImport(), Guid("50FB36CD-3063-4B73-BDBB-958087F2D8BA"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)> _
Public Interface IDeckLinkIterator
    ''' <summary>
    ''' The method will result in a strong reference (a reference count increment) to
    ''' the returned instance of IDeckLink. Should the caller discard any references
    ''' to this instance, for example by releasing the containing variable, the instance
    ''' of IDeckLink will be destroyed. (i.e. its lifetime is automatically managed
    ''' once it is returned to the caller).
    ''' Once all of the attached devices have been returned the iterator will return E_FAIL.
    ''' </summary>
    ''' <returns>
    ''' S_OK            on success
    ''' S_FALSE         if no further IDeckLink instances available
    ''' E_INVALIDARG    if deckLinkInstance is null
    ''' E_OUTOFMEMORY   if an IDeckLink instance could not be allocated for return
    ''' </returns>
    <PreserveSig()> _
    Function [Next](ByRef device As IDeckLink) As Integer
End Interface

''' <summary>
''' The coclass interface: New on it creates CDeckLinkIteratorClass.
''' </summary>
<ComImport(), Guid("50FB36CD-3063-4B73-BDBB-958087F2D8BA"), CoClass(GetType(CDeckLinkIteratorClass))> _
Public Interface CDeckLinkIterator
    Inherits IDeckLinkIterator
End Interface

''' <summary>
''' Every method here carries PreserveSig, so a failing HRESULT comes back as the Integer result
''' instead of being raised as a COMException. Callers must test for 0 (S_OK) themselves, and
''' S_FALSE is the positive value 1, not a failure code. With InterfaceIsIUnknown the methods
''' are called straight through the vtable in declaration order. So methods must not be
''' reordered, inserted or removed, and the Guid must match the interface ID the driver answers
''' QueryInterface with. A .NET cast of a COM object to this interface throws
''' InvalidCastException if the object does not implement it. Parameter sizes matter as well.
''' Long is 64-bit to match int64_t, Double is 64-bit, the ID enum is 32-bit, and Boolean
''' marshals as a 4-byte Win32 BOOL by default.
''' </summary>
<ComImport()> _
<Guid("17D4BF8E-4911-473A-80A0-731CF6FF345B")> _
<InterfaceType(ComInterfaceType.InterfaceIsIUnknown)> _
Public Interface IDeckLinkProfileAttributes

    ''' <summary>
    ''' Returns a boolean property by it's ID.
    ''' <param name="cfgID">ID of the flag to query</param>
    ''' <param name="value">Flag value</param>
    ''' </summary>
    ''' <returns>
    ''' S_OK                   success
    ''' E_FAIL                 failure (operation failed)
    ''' E_INVALIDARG           Flag value is an invalid type
    ''' E_INVALIDARG           The ID is not recognised
    ''' </returns>
    <PreserveSig()> _
    Function GetFlag(ByVal cfgID As BMDDeckLinkAttributeID, ByRef value As Boolean) As Integer

    ''' <summary>
    ''' Returns an integer property by it's ID.
    ''' <param name="cfgID">ID of the integer to query</param>
    ''' <param name="value">Integer value</param>
    ''' </summary>
    ''' <returns>
    ''' S_OK                   success
    ''' E_FAIL                 failure (operation failed)
    ''' E_INVALIDARG           Integer value is an invalid type
    ''' E_INVALIDARG           ID is not recognised
    ''' </returns>
    <PreserveSig()> _
    Function GetInt(ByVal cfgID As BMDDeckLinkAttributeID, ByRef value As Long) As Integer

    ''' <summary>
    ''' Returns a float property by it's ID.
    ''' <param name="cfgID">ID of the float to query</param>
    ''' <param name="value">Float value</param>
    ''' </summary>
    ''' <returns>
    ''' S_OK                   success
    ''' E_FAIL                 failure (operation failed)
    ''' E_INVALIDARG           Float value is an invalid type
    ''' E_INVALIDARG           The ID is not recognised
    ''' </returns>
    <PreserveSig()> _
    Function GetFloat(ByVal cfgID As BMDDeckLinkAttributeID, ByRef value As Double) As Integer

    ''' <summary>
    ''' Returns a string property by it's ID.
    ''' <param name="cfgID">ID of the string to query</param>
    ''' <param name="value">Output parameter pointing to string value. Free with free() when done.</param>
    ''' </summary>
    ''' <returns>
    ''' S_OK                   success
    ''' E_FAIL                 failure (operation failed)
    ''' E_INVALIDARG           String value is an invalid type
    ''' E_INVALIDARG           The ID is not recognised
    ''' </returns>
    <PreserveSig()> _
    Function GetString(ByVal cfgID As BMDDeckLinkAttributeID, <MarshalAs(UnmanagedType.BStr)> ByRef value As String) As Integer

End Interface

''' <summary>
''' Allows the client to enumerate all profiles present on a device. This object is 
''' returned from IDeckLinkProfile::GetPeers and will contain the profiles allowed for
''' switching that are present in the device's current profile.
''' </summary>
<ComImport(), Guid("29E5A8C0-8BE4-46EB-93AC-31DAAB5B7BF2"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)> _
Public Interface IDeckLinkProfileIterator

    ''' <summary>
    ''' Gets the next DeckLink profile instance.
    ''' Passing a profile object causes that object's reference count to be decremented.
    ''' </summary>
    ''' <returns>
    ''' S_OK            if the iterator has been stepped
    ''' S_FALSE         if there are no more profiles available
    ''' E_INVALIDARG    if a profile is not null and is not an IDecklinkProfile object
    ''' E_POINTER       if pProfile is null
    ''' </returns>
    <PreserveSig()> _
    Function [Next](<Out()> ByRef profile As IDecklinkProfile) As Integer

End Interface

''' <summary>
''' Interface to query and change the profiles on a capture device
''' </summary>
<ComImport(), Guid("30D41429-3998-4B6D-84F8-78C94A797C6E"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)> _
Public Interface IDeckLinkProfileManager

    ''' <summary>
    ''' Returns an IDeckLinkProfileIterator object with which the available profiles
    ''' in the connected device's profile can be enumerated. Note that this object
    ''' contains two sets of profiles which are updated based on the IDeckLinkProfile::GetPeers
    ''' function.
    ''' <param name="profileIterator">The receiving interface</param>
    ''' </summary>
    ''' <returns>
    ''' S_OK            if the profiles were successfully put into the iterator
    ''' E_POINTER       if profileIterator is NULL
    ''' </returns>
    <PreserveSig()> _
    Function GetProfiles(<Out()> ByRef profileIterator As IDeckLinkProfileIterator) As Integer

    ''' <summary>
    ''' Returns the requested IDeckLinkProfile object. This can be used to query
    ''' whether the profile is currently running or not, and to change profile.
    ''' <param name="profileID">The ID of the profile to be retrieved</param>
    ''' <param name="profile">The receiving interface</param>
    ''' </summary>
    ''' <returns>
    ''' S_OK            success
    ''' </returns>
    <PreserveSig()> _
    Function GetProfile(ByVal profileID As BMDProfileID, _
                        <Out()> ByRef profile As IDecklinkProfile) As Integer


    ''' <summary>
    ''' Sets a callback to be used to communicate changes to profile state.
    ''' <param name="callback">The new callback to receive notifications of profile changes</param>
    ''' </summary>
    ''' <returns>
    ''' S_OK            success
    ''' E_NOTIMPL       in profile manager mode
    ''' </returns>
    <PreserveSig()> _
    Function SetCallback(ByVal callback As IDecklinkProfileCallback) As Integer
End Interface

''' <summary>
''' Defines a profile that may be present on a device.
''' </summary>
<ComImport(), Guid("16093466-674A-432B-9DA0-1AC2C5A8241C"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)> _
Public Interface IDecklinkProfile

    ''' <summary>
    ''' Returns the DeckLink device associated with this profile. This can be used
    ''' to query the IDeckLink::GetModelName and IDeckLink::GetDisplayName for UI
    ''' purposes.
    ''' <param name="device">The device for this profile</param>
    ''' </summary>
    ''' <returns>
    ''' S_OK            success  
    ''' E_POINTER       if device is null
    ''' </returns>
    <PreserveSig()> _
    Function GetDevice(ByRef device As IDeckLink) As Integer


    ''' <summary>
    ''' Returns whether the profile is currently active.
    ''' <param name="bActive">The receiving flag</param>
    ''' </summary>
    ''' <returns>
    ''' S_OK            success
    ''' E_POINTER       if activated is null
    ''' </returns>
    <PreserveSig()> _
    Function IsActive(ByRef bActive As Boolean) As Integer

    ''' <summary>
    ''' Change the profile on the profile manager. While the profile is changing 
    ''' IDecklinkProfile::IsActive will return false on both profiles and they will 
    ''' both be removed from IDeckLinkProfileManager::Profiles. Upon completion of
    ''' the profile change, this callee will be activated and will be present in the
    ''' iterator from IDeckLinkProfileManager::Profiles, if the operation was successful.
    ''' The DeckLink device will be removed and re-enumerated with this service so all device
    ''' references will be lost after calling this method - applications should call
    ''' IDecklinkProfile::GetDevice after calling this method. DeckLink SDK objects
    ''' belonging to this service must be released for the profile switching to succeed.
    ''' </summary>
    ''' <returns>
    ''' S_OK                     success      
    ''' E_FAIL                   failure      
    ''' E_ACCESSDENIED           permissions denied to change the profile      
    ''' S_FALSE                  the requested profile could not be activated at this time. 
    ''' E_INVALIDARG             the requested profile is not valid for use      
    ''' </returns>
    <PreserveSig()> _
    Function SetActive() As Integer

    ''' <summary>
    ''' Get an iterator of profiles that are allowed to be switched to from this 
    ''' profile (which includes this profile in its iterator). All profiles must exist on the same
    ''' physical device as the current profile in order to be listed in this way.
    ''' <param name="profileIterator">The receiving profile</param>
    ''' </summary>
    ''' <returns>
    ''' S_OK            if the profiles were successfully put into the iterator
    ''' E_POINTER       if profileIterator is null
    ''' </returns>
    <PreserveSig()> _
    Function GetPeers(ByRef profileIterator As IDeckLinkProfileIterator) As Integer

End Interface

''' <summary>
''' Profile callback class. This must be implemented by the user and installed using IDeckLinkProfileManager::SetCallback
''' </summary>
<ComImport(), Guid("A4F9341E-97AA-4E04-8935-15F809898CEA"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)> _
Public Interface IDecklinkProfileCallback

    ''' <summary>
    ''' Called when the profile is about to be changed. While the profile is changing 
    ''' IDecklinkProfile::IsActive will return false on both profiles and they will 
    ''' both be removed from IDeckLinkProfileManager::Profiles. Upon completion of
    ''' the profile change, this callee will be activated and will be present in the
    ''' iterator from IDeckLinkProfileManager::Profiles, if the operation was successful.
    ''' ** DeckLink SDK objects belonging to this service must be released for the profile
    ''' switching to succeed. **
    ''' </summary>
    ''' <returns>
    ''' S_OK   success
    ''' </returns>
    <PreserveSig()> _
    Function ProfileChanging(ByVal profileToBeActivated As IDecklinkProfile) As Integer

    ''' <summary>
    ''' Notifies that the IDecklinkProfile::IsActive flag has changed to true.
    ''' </summary>
    ''' <returns>
    ''' S_OK   success
    ''' </returns>
    <PreserveSig()> _
    Function ProfileActivated(ByVal activatedProfile As IDecklinkProfile) As Integer
End Interface

End Namespace
