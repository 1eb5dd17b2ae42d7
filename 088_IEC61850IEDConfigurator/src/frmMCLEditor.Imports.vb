Imports IEC61850_IED_Configurator.SCL

Imports SCLLib.MappingStructure_CID
Imports CommunicationsLib.ICDStructure
Imports IEC61850_IED_Configurator.CommsMapping
Imports SCLLib
Imports gPopup
Imports ErrorHandler.CommonErrorDescriptions
Imports FPNLib
Imports IEC61850_IED_Configurator.Utils

Partial Public Class frmMCLEditor
    Inherits System.Windows.Forms.Form

End Class
