namespace Studio.Settings
{
    /// <summary>
    /// Indexes of the system tree icons. IconHelper reads index N as the resource image "_N";
    /// the indexes the tree elements return as numbers (0 unsupported, 1 and 26 storage, 2 substation,
    /// 3 voltage level, 15 and 16 connections) are left free.
    /// </summary>
    public static class AmosGuiIconIndex
    {
        public const int Amos_Gui_Icon_Bay = 4;
        public const int Amos_Gui_Icon_Interface = 5;
        public const int Amos_Gui_Icon_DeviceNormal = 6;
        public const int Amos_Gui_Icon_DeviceNormalEnabled = 7;
        public const int Amos_Gui_Icon_DeviceRedirect = 8;
        public const int Amos_Gui_Icon_DeviceRedirectEnabled = 9;
        public const int Amos_Gui_Icon_DeviceTemplate = 10;
        public const int Amos_Gui_Icon_DeviceS30Protocol = 11;
        public const int Amos_Gui_Icon_File = 12;
        public const int Amos_Gui_Icon_FolderOpen = 13;
        public const int Amos_Gui_Icon_FolderClosed = 14;
        public const int Amos_Gui_Icon_FileLock = 17;
        public const int Amos_Gui_Icon_FileDisturb = 18;
        public const int Amos_GUI_Icon_FileEvent = 19;
        public const int Amos_Gui_Icon_FileFlash = 21;
        public const int Amos_Gui_Icon_FileDevice = 22;
        public const int Amos_Gui_Icon_FileReadout = 23;
        public const int Amos_Gui_Icon_FileLogic = 24;
        public const int Amos_Gui_Icon_FileMimic = 25;
        public const int Amos_Gui_Icon_FileSettings = 27;
        public const int Amos_Gui_Icon_File_SLD = 28;
        public const int Amos_Gui_Icon_FileError = 29;
        public const int Amos_Gui_Icon_FolderGrey = 30;
        public const int Amos_Gui_Icon_FolderOpenGrey = 31;
        public const int Amos_Gui_Icon_FolderOpenUserDataFolder = 32;
        public const int Amos_Gui_Icon_FolderClosedUserDataFolder = 33;
        public const int Amos_Gui_Icon_UpDownlaodFolder = 34;
        public const int Amos_Gui_Icon_UpDownlaodFolder1 = 35;
    }
}
