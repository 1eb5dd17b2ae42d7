/*
 * Stdcall callback type for native code that passes credentials and permission flags. Each sbyte**
 * list is followed by its int length, and the two bool flags cross as single bytes.
 */
using System.Runtime.InteropServices;

[UnmanagedFunctionPointer(CallingConvention.StdCall)]
unsafe internal delegate int GetUsernameAndPasswordCSEd3Delegate(sbyte* username, sbyte* password, sbyte* securityUser, sbyte** alowedActionOperator, int scrLenA, sbyte** alowedActionFieldDevice, int scrLenD, sbyte** alowedActionPhysDevice, int scrLenF, int canReadRegParameters, int canWriteRegParameters, int canReadSettings, int canWriteSettings, int canListen, sbyte* modelName, sbyte* soapPhysDev, [MarshalAs(UnmanagedType.U1)] bool canEditOrReplaceDataModel, [MarshalAs(UnmanagedType.U1)] bool canSendModel, int multipleLoginMode);
