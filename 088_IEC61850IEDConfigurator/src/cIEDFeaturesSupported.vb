Imports SCLLib
''' <summary>
''' All three flags default to False and are set together only when MelrovexIED is True. They are
''' fixed once the object is constructed.
''' </summary>
Public Class cIEDFeaturesSupported
  Private m_EditSupported As Boolean = False
  Private m_DownloadSupported As Boolean = False
  Private m_ValidationSupported As Boolean = False

  Public ReadOnly Property EditSupported As Boolean
    Get
      Return m_EditSupported
    End Get
  End Property

  Public ReadOnly Property DownloadSupported() As Boolean
    Get
      Return m_DownloadSupported
    End Get
  End Property

  Public ReadOnly Property ValidationSupported() As Boolean
    Get
      Return m_ValidationSupported
    End Get
  End Property

  Public Sub New(ByVal IED As SCLLib.cIEDIdentification)
    'Simplify support for multiple content types during this major refactoring. Ultimately
    'when all devices support all options, knowledge of individual components (Icd,edi..) will disapear.
    If IED.MelrovexIED = True Then
      m_EditSupported = True
      m_ValidationSupported = True
      m_DownloadSupported = True
    End If
  End Sub
End Class
