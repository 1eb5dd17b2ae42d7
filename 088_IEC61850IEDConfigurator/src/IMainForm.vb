' Declares what a main application window exposes to other code: its menu, tool strip, recent-file
' list, MDI children and icon, and calls that set the wait cursor, update or reset two status
' messages, refresh, and retitle.
Imports System.ComponentModel
Imports System.Windows.Forms

Public Interface IMainForm

    ReadOnly Property TheMenuStrip As MenuStrip
    ReadOnly Property TheToolStrip As ToolStrip
    ReadOnly Property TheRecentFileList As cRecentFileListEngine
    ReadOnly Property TheMDIChildren As Form()
    ReadOnly Property IsMDIContainer As Boolean
    ReadOnly Property TheIcon As Icon
    ReadOnly Property CanClose As Boolean 'Return true if no form has unsaved data
    Sub SetWaitCursor(ByVal State As Boolean)
    Sub UpdatePrimaryStatus(ByVal StatusMsg As String)
    Sub UpdateSecondaryStatus(ByVal StatusMsg As String)
    Sub ResetStatus()
    Sub Refresh()
    Sub SetCanClose(ByVal Value As Boolean)
    Sub UpdateTitle()

End Interface
