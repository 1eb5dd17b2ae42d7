' Keeps a most-recently-used list of file paths, stored in application settings under the keys
' RecentFile0 to RecentFile9 and shown as numbered items under a ToolStrip menu. The constructor
' loads all ten stored slots into m_RecentFileListArray. After that, each change (Add, Remove,
' setting a new count) rebuilds the menu, writes the shown slots back and saves the settings.
' Clicking a menu item raises RecentFileList_OnClick with that item's full path. The array must
' hold at least ten entries before the other members run, and the constructor's load provides
' them.
Imports System.Windows.Forms

Public Class cRecentFileListEngine
    Inherits cList

    Private Class RecentFileListSettings

        ''' <summary>
        ''' Holds the slot number as text and is shared with the private property, so each public
        ''' accessor sets it before reading or writing through the property.
        ''' </summary>
        Private m_Index As String = String.Empty

        Private Property RecentFileListItemSetting() As String
            Get
                Dim Value As String = CStr(My.Settings.Item("RecentFile" & m_Index))
                Return Value
            End Get
            Set(ByVal Value As String)
                My.Settings.Item("RecentFile" & m_Index) = Value
            End Set
        End Property

        ''' <summary>
        ''' Returns String.Empty when the setting cannot be read, for example when no RecentFile
        ''' setting exists for that index.
        ''' </summary>
        Public Function GetRecentFileListItemSetting(ByVal Index As Integer) As String
            Try
                m_Index = Index.ToString
                Return RecentFileListItemSetting
            Catch ex As Exception
                Return String.Empty
            End Try
        End Function

        ''' <summary>
        ''' Write failures are swallowed, so a slot with no matching setting key is silently not
        ''' stored.
        ''' </summary>
        Public Sub SetRecentFileListItemSetting(ByVal Index As Integer, ByVal Value As String)
            Try
                m_Index = Index.ToString
                RecentFileListItemSetting = Value
            Catch ex As Exception

            End Try
        End Sub

    End Class

    ''' <summary>
    ''' Ten slots are always loaded, and the unused ones are blanked, however many entries are
    ''' shown.
    ''' </summary>
    Private Const NUMBER_OF_SUPPORTED_RECENT_FILES As Integer = 10

    Private m_RecentFileListArray As New ArrayList
    Private m_RecentFileListMenu As ToolStripMenuItem
    Private m_RelatedSeperator As ToolStripSeparator
    ''' <summary>
    ''' Holds the last shown index, one less than the requested count; for a count of 5 it is 4, and
    ''' the loops run over indexes 0 to 4.
    ''' </summary>
    Private m_NumberOfRecentFiles As Integer
    Private m_RecentFileListSettings As New RecentFileListSettings

    Public Event RecentFileList_OnClick(ByVal FileText As String)

    ''' <summary>
    ''' Setting a new count at once rebuilds the menu and blanks and saves the slots beyond it, so
    ''' shrinking the count discards those entries.
    ''' </summary>
    Public Property NumberOfRecentFiles() As Integer
        Get
            Return m_NumberOfRecentFiles + 1
        End Get
        Set(ByVal Value As Integer)
            m_NumberOfRecentFiles = Value - 1
            UpdateMenuItems()
            UpdateApplicationSettings()
        End Set
    End Property

    ''' <summary>
    ''' The settings must be loaded before the menu is built, because UpdateMenuItems and
    ''' UpdateApplicationSettings index into the array up to the last shown slot.
    ''' </summary>
    Public Sub New(ByVal mnuRecentFileList As ToolStripMenuItem, ByVal mnuRelatedSeperator As ToolStripSeparator, ByVal NumberOfFiles As Integer)
        MyBase.New()
        m_RecentFileListMenu = mnuRecentFileList
        m_RelatedSeperator = mnuRelatedSeperator
        m_NumberOfRecentFiles = NumberOfFiles - 1
        LoadApplicationSettings()
        UpdateMenuItems()
        UpdateApplicationSettings()
    End Sub

    ''' <summary>
    ''' Moves an existing path to the front, or inserts a new one at index 0 and shifts the others
    ''' down. Matching is exact and case-sensitive and only covers the shown slots. Example with
    ''' count 3 and list a, b, c: Add(b) gives b, a, c; then Add(d) gives d, b, a, c, with only d,
    ''' b, a shown.
    ''' </summary>
    Public Overrides Sub Add(ByVal FileText As Object)
        Dim indx As Integer

        For indx = 0 To m_NumberOfRecentFiles
            If String.Equals(m_RecentFileListArray.Item(indx).ToString(), FileText.ToString()) Then
                m_RecentFileListArray.RemoveAt(indx)
                Exit For
            End If
        Next

        m_RecentFileListArray.Insert(0, FileText.ToString())

        UpdateMenuItems()
        UpdateApplicationSettings()

    End Sub

    ''' <summary>
    ''' Each removal appends a blank, so the array keeps its length and the later slots stay
    ''' addressable.
    ''' </summary>
    Public Overrides Sub Remove(ByVal FileText As Object)
        Dim indx As Integer

        For indx = 0 To m_NumberOfRecentFiles
            If String.Equals(m_RecentFileListArray.Item(indx).ToString(), FileText.ToString()) Then
                m_RecentFileListArray.RemoveAt(indx)
                m_RecentFileListArray.Add(String.Empty)
            End If
        Next
        UpdateMenuItems()
        UpdateApplicationSettings()
    End Sub

    ''' <summary>
    ''' The menu is rebuilt from scratch each time. Blank slots are skipped but still use up their
    ''' number, so each accelerator digit is the slot index plus one.
    ''' </summary>
    Private Sub UpdateMenuItems()

        Dim Index As Integer
        Dim ItemAdded As Boolean = False

        m_RecentFileListMenu.DropDownItems.Clear()

        For Index = 0 To m_NumberOfRecentFiles
            If Not String.IsNullOrEmpty(m_RecentFileListArray.Item(Index).ToString()) Then
                Dim NewShortFileName As New cShortPathName(CStr(m_RecentFileListArray.Item(Index)))
                NewShortFileName.Execute()
                ' The display text uses the shortened name, while Tag keeps the full path that the
                ' click handler passes on.
                m_RecentFileListMenu.DropDownItems.Add("&" & CStr(Index + 1) & ". " & NewShortFileName.ShortPathName, Nothing, AddressOf RecentFileList_Click).Tag = System.IO.Path.GetFullPath(CStr(m_RecentFileListArray(Index)))
                ItemAdded = True
            End If
        Next

        ' With no entries, the menu item and its optional separator are hidden.
        m_RecentFileListMenu.Visible = ItemAdded
        If m_RelatedSeperator IsNot Nothing Then
            m_RelatedSeperator.Visible = ItemAdded
        End If

    End Sub

    Private Sub RecentFileList_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim SenderItem As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
        RaiseEvent RecentFileList_OnClick(SenderItem.Tag.ToString())
    End Sub

    Private Sub LoadApplicationSettings()
        Dim Index As Integer
        For Index = 0 To NUMBER_OF_SUPPORTED_RECENT_FILES - 1
            m_RecentFileListArray.Add(m_RecentFileListSettings.GetRecentFileListItemSetting(Index))
        Next
    End Sub

    ''' <summary>
    ''' Writes the shown slots to settings, then blanks the remaining slots up to the tenth in both
    ''' the settings and the array before saving.
    ''' </summary>
    Private Sub UpdateApplicationSettings()
        Dim Index As Integer

        For Index = 0 To m_NumberOfRecentFiles
            m_RecentFileListSettings.SetRecentFileListItemSetting(Index, m_RecentFileListArray(Index).ToString())
        Next

        For Index = m_NumberOfRecentFiles + 1 To NUMBER_OF_SUPPORTED_RECENT_FILES - 1
            m_RecentFileListSettings.SetRecentFileListItemSetting(Index, String.Empty)
            m_RecentFileListArray(Index) = String.Empty
        Next

        My.Settings.Save()

    End Sub

End Class
