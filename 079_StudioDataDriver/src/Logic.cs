/// <summary>
/// Delegate types with pointer-based signatures: a cancelled-authorization notice, password and
/// username-and-password queries that take a DeviceInfo pointer with buffer sizes and option and
/// mode arguments, acceptance notices, and a security-event logger taking a source, an event id, a
/// message and two data pointers.
/// </summary>
internal delegate void AuthorizationCancelledDelegate();
internal unsafe delegate int GetPasswordDelegate(DeviceInfo* deviceInfo, sbyte** password, int passwordSize, int* level, int option, int mode);
internal unsafe delegate int GetUsernameAndPasswordCSEd3Delegate(DeviceInfo* deviceInfo, sbyte** username, int usernameSize, sbyte** password, int passwordSize, sbyte** extra, int extraSize, int option, int mode);
internal unsafe delegate int GetUsernameAndPasswordDelegate(DeviceInfo* deviceInfo, sbyte** username, int usernameSize, sbyte** password, int* passwordSize, int option, int mode, int flags);
internal unsafe delegate int LogSecurityEventDelegate(sbyte* source, ushort eventId, sbyte* message, byte* firstData, byte* secondData);
internal unsafe delegate int PasswordAcceptedDelegate(sbyte* password);
internal unsafe delegate int UsernameAndPasswordAcceptedDelegate(sbyte* username);
