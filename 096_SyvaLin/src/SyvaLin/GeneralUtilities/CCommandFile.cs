using System;
using System.IO;
using SyvaLin.Utils;
using Resource = SyvaLin.GeneralUtilities.Resource1;



namespace SyvaLin.GeneralUtilities
{
  public class CCommandFile 
  {
    /// <summary>
    /// QNX specific commands - filled within commandfile
    /// </summary>
    public enum TenQNXCommand : long
                              { CMD_noop               //!< do nothing (no result file generated)
                              , CMD_delete             //!< delete resource file (file, directory) - path with files
                              , CMD_getDevFolderInfo   //!< returns Device folder and files as list\ endless (delimiter)
                              , CMD_getIDFile          //!< returns ID file (C-format, 7 bit ascii text)
                              , CMD_getSettings        //!< get settings basic handling - covers WiFi settings and MAC ID, no command written
                              , CMD_Restart            //!< restart of App (HWC unit)
                              , CMD_Transfer           //!< create and transfers Header File: "application.hdr" to specified path
                              , CMD_Read               //!< read certain resource: Device (Serial Number), Firmware ... (all resources within FILTER_CMD_READ_RESOURCE)
                              , CMD_Write              //!< write certain resource already present
                              , CMD_WriteMacAddress    //!< write MAC address
                              , CMD_etc                //!< additional undefined commands
    };
    /// <summary>
    /// command file variables describing the to be transmitted command file
    /// </summary>
    private String m_strActualAction; 
    private int m_iActualActionNr;   
    private String m_strResultFileSpec;
    //
     /// <summary>
    /// command file variables describing the to be transmitted command file
    /// for command file creation and transmission
    /// </summary>
    private String  m_strCmdFileSpec;
    private String  m_strTerminationFileSpec;
    private StreamWriter m_FCmdFile;
    private StreamWriter m_FCmdTerminationFile;
    private String m_strArgument1;
    private String m_strArgument2;
    private TenQNXCommand m_enQNXCommand;
    /// <summary>
    /// upon creation - describes jobs to be done - evaluated after HWC reboot 
    /// </summary>
    [FlagsAttribute]
    public enum TenJobs : int
    {
      eeUndefined   = 1, //!< not initialized
      eeDoSend      = 2, //!< no file transfer from HWC unit - command only
      eeDoReceive   = 4  //!< after restart, file transfer from HWC inc. receive is needed (mainly because uninitialized object
    };
    private CCommandFile.TenJobs m_enJobsToDo;
    private String m_strCFTempWorkingDir = "";

    ///<summary>
    /// constructor - creates and clears
    ///</summary>
    public CCommandFile(CCommandFile.TenQNXCommand enQNXCommand, String strArgument1, String strArgument2, String strTempWorkingDir)
    {
      m_strCmdFileSpec = "";
      m_FCmdFile = null;
      m_strArgument1 = strArgument1;
      m_strArgument2 = strArgument2;
      m_enQNXCommand = TenQNXCommand.CMD_noop;
      if (enQNXCommand != TenQNXCommand.CMD_noop) { m_enQNXCommand = enQNXCommand; }
      //
      if (!CalvitecApplicationData.IsAscii(strTempWorkingDir)) { strTempWorkingDir = CalvitecApplicationData.Get(); }
      m_strCFTempWorkingDir = strTempWorkingDir;

      m_strCmdFileSpec = strTempWorkingDir;
      if (!m_strCmdFileSpec.EndsWith("\\")) { m_strCmdFileSpec += "\\"; };
      m_strCmdFileSpec += "command";
      if (System.IO.File.Exists(m_strCmdFileSpec)) { System.IO.File.Delete(m_strCmdFileSpec); }

      m_enJobsToDo = TenJobs.eeUndefined;
      //
      m_strActualAction = "";
      m_iActualActionNr = -1;
    }
    /// <summary>
    /// creates termination file
    /// requires that at least the work directory is defined
    /// use base name for termination file
    /// input:  void
    /// output: result message of the creation
    /// </summary>
    public TResultMessage createTerminationFile()
    {
      TResultMessage enResult = new TResultMessage(true);
      enResult.clear();
      m_strTerminationFileSpec = System.IO.Path.Combine(m_strCFTempWorkingDir, "comm_terminated");
      //
      try
      {
        if (System.IO.File.Exists(m_strTerminationFileSpec)) { System.IO.File.Delete(m_strTerminationFileSpec); }
        m_FCmdTerminationFile = System.IO.File.CreateText(m_strTerminationFileSpec);
        m_FCmdTerminationFile.Flush();
        m_FCmdTerminationFile.Close();
      }
      catch (System.Exception err)
      {
        enResult.iValue = -1016;  // general error
        enResult.strMessage = err.Message;
        m_strTerminationFileSpec = "";
        return enResult;
      }
      if (m_FCmdTerminationFile == null) // e.g. cannot be created- access right ...
      {
        enResult.iValue = -3;  // general error
        m_strTerminationFileSpec = "";
        return enResult;
      }
      return enResult;
    }
    
    public Boolean isValid()  // no pointer no valid 
    {
        return true;
    }
    /// <summary>
    /// e.g. for analysis "stat"
    /// </summary>
    /// <returns>file name of upload command file</returns>
    public String getCmdFileSpec()
    {
      return m_strCmdFileSpec;
    }
    /// <summary>
    /// delete, but later - "stat"
    /// </summary>
    /// <returns>file name of termination file</returns>
    public String getTerminationFileSpec()
    {
      return m_strTerminationFileSpec;
    }
    /// <summary>
    /// default = CMD_noop, if first creation of pointer class
    /// handling: read/write - target directory ... param
    /// </summary>
    /// <returns>creation result</returns>
    public TResultMessage createCommandFile()
    {
      TResultMessage enResult = new TResultMessage(true);
      enResult.clear();
      
      if (m_strCmdFileSpec == "") // filename checked before 
      {
        enResult.iValue = -2;
        return enResult;
      }
      //  
      try{
          m_FCmdFile = System.IO.File.CreateText(m_strCmdFileSpec);
      }
      catch (System.Exception err)
      {
        enResult.iValue = -1016;
        enResult.strMessage = err.Message;
        return enResult;
      }

      if (m_FCmdFile == null) // e.g. cannot be created
      {
        enResult.iValue = -3;
        return enResult;
      }
   
      String sommand = "";
      m_enJobsToDo = TenJobs.eeDoSend | TenJobs.eeDoReceive; // default is standard reboot to perform both 
      switch (m_enQNXCommand)   // what is QNX supposed to do...
      {
          case TenQNXCommand.CMD_delete: // e.g. remove of existing file
              {
                  sommand = "delete " + m_strArgument1;
                  m_strActualAction = "command_delete";
                  m_iActualActionNr = 1;
                  m_enJobsToDo = TenJobs.eeDoSend; // only command, no results
              }
              break;
          case TenQNXCommand.CMD_getDevFolderInfo: // read device list (serial numbers) as available on HWC unit (by master log perspective)
              {
                  sommand = "read DeviceDirectory";
                  m_strActualAction = "command_getDevFolderInfo";
                  m_iActualActionNr = 3;
              }
              break;
          case TenQNXCommand.CMD_getIDFile: // read device id file: device serial numbers available on HWC unit: formatted: .dat file
              {
                  sommand = "read DeviceIdData";
                  m_strActualAction = "command_getIDFile";
                  m_iActualActionNr = 4;
              }
              break;
          case TenQNXCommand.CMD_Restart: // firmware update
              {
                  sommand = "restart";
                  m_strActualAction = "command_Restart";
                  m_iActualActionNr = 5;
                  m_enJobsToDo = TenJobs.eeDoSend; // only command, no results
              }
              break;
          case TenQNXCommand.CMD_Transfer: // transfer of header file to device (triggers Firmware/application update at next reboot)
              {
                  sommand = "transfer";
                  m_strActualAction = "command_Transfer";
                  m_iActualActionNr = 6;
                  m_enJobsToDo = TenJobs.eeDoSend; // only command, no results, transmissison is performed beforehand with sftp client
              }
              break;
          case TenQNXCommand.CMD_Read: // resource read (e.g. Device)
              {
                  sommand = "read " + m_strArgument1;
                  m_strActualAction = "command_Read";
                  m_iActualActionNr = 7;
              }
              break;
          case TenQNXCommand.CMD_Write: //   resource (directory path) write
              {
                  sommand = "write " + m_strArgument1 + " " + m_strArgument2;
                  m_strActualAction = "command_Write";
                  m_iActualActionNr = 8;                  
              }
              break;
          case TenQNXCommand.CMD_WriteMacAddress: //   resource (directory path) write
              {
                  sommand = "write MACAddress " + m_strArgument1;
                  m_strActualAction = "command_WriteMacAddress";
                  m_iActualActionNr = 9;                  
              }
              break;
          // default = TenQNXCommand.CMD_noop: // then command file shall be empty!!!
          default: 
              {
                  sommand = "";  // no command is empty 
                  m_strActualAction = "NoCommand";
                  m_iActualActionNr = 0;
              }
              break;   
      }
      //
      try{
         m_FCmdFile.Write(sommand);  
         m_FCmdFile.Flush();
         m_FCmdFile.Close();
      }
      catch (System.Exception err)
      {
          enResult.iValue = 1016;
          enResult.strMessage = err.Message;
          return enResult;
      }
      //
      enResult.iValue = 0;
      enResult.strMessage = Resource.IDM_I_CMDFILECREATED;
      enResult.bSuccess = true;
      return enResult;
    }
    /// <summary>
    /// checks whether the file can be opened exclusively
    /// </summary>
    protected virtual bool IsFileLocked(FileInfo file)
    {
      FileStream stream = null;
      try
      {
        stream = file.Open(FileMode.Open, FileAccess.ReadWrite, FileShare.None);
      }
      catch (IOException)
      {
        //the file is unavailable because it is:
        //still being written to
        //or being processed by another thread
        //or does not exist (has already been processed)
        return true;
      }
      finally
      {
        if (stream != null)
          stream.Close();
      }
      //file is not locked
      return false;
    }
    /// <summary>
    /// straight delete
    /// !! careful with points to instanciated calvitecCommandFile Pointer after deletion, resets content, keep settings
    /// </summary>
    public void delete()
    {
        if ((!String.IsNullOrEmpty(m_strCmdFileSpec)) && (System.IO.File.Exists(m_strCmdFileSpec)))
        {
            System.IO.FileInfo aFileInfo = new System.IO.FileInfo(m_strCmdFileSpec);
            if (IsFileLocked(aFileInfo) == false) // no open file by terminatoin manager -> then try immediately -> pointer gets invalid
            {
                try
                {
                    System.IO.File.Delete(m_strCmdFileSpec);
                }
                catch (System.Exception err)  // failed to delete (readonly, access ...
                {
                    err.ToString();
                }
            }
        }
        m_strCmdFileSpec = ""; // "safety" for secondary access
        m_enJobsToDo = TenJobs.eeUndefined;
    }
    /// <summary>
    /// check flag whether "only" send function shall be performed by transmission manager
    /// </summary>  
    public Boolean IsSendOnly()
    {
        return (m_enJobsToDo ^ TenJobs.eeDoSend) == 0; // only flag eeDoSend present?
    }
    public Boolean IsSend()
    {
        return (m_enJobsToDo & TenJobs.eeDoSend) == TenJobs.eeDoSend; // flag eeDoSend present?
    }
    /// <summary>
    /// check flag whether "send and receive" function is needed to be performed by transmission manager
    /// </summary>
    /// <returns></returns>
    public Boolean IsReceiveOnly()
    {
        return (m_enJobsToDo ^ TenJobs.eeDoReceive) == 0; // only flag eeDoReceive present?
    }
    public Boolean IsReceive()
    {
        return (m_enJobsToDo & TenJobs.eeDoReceive) == TenJobs.eeDoReceive; // flag eeDoReceive present?
    }
    /// <summary>
    /// result file expected by client
    /// if full filespec is not available default is defined
    /// </summary>
    /// <returns>result file file spec</returns>
    public String getResultFileSpec()
    {
        String strFileSpec;
        if (String.IsNullOrEmpty(m_strResultFileSpec))
        {
            strFileSpec = m_strCFTempWorkingDir;
            if (!strFileSpec.EndsWith("\\")) { strFileSpec += "\\"; }
            strFileSpec += "result";
            m_strResultFileSpec = strFileSpec;
        }
        else
        {
            strFileSpec = m_strResultFileSpec;
        }
        return strFileSpec;
    }
    /// <summary>
    /// set result file to any to be reserved scenario
    /// </summary>
    /// <param name="strResultFileSpec"></param>
    public void setResultFileSpec(String strResultFileSpec)
    {
      m_strResultFileSpec = strResultFileSpec;
    }
    public void deleteResultFile()
    {
        if (!String.IsNullOrEmpty(m_strResultFileSpec))
        {
            try
            {
                System.IO.File.Delete(m_strResultFileSpec);
            }
            catch (System.Exception err)  // failed to delete (readonly, access ...
            {
                err.ToString();
            }
        }
        //
        m_strResultFileSpec = "";
    }

    /// <summary>
    /// returns a default result message
    /// </summary>
    /// <returns></returns>
    public TResultMessage isCommandExecuted()
    {
      return new TResultMessage(true);
    }
    /// <returns>iResult</returns>
    public int CleanUp()
    {
        int iResult = 0;
        m_enJobsToDo = TenJobs.eeUndefined;
        if (m_strCmdFileSpec == "") { return iResult; } // filename checked before -> nothing to be done
            
        try
        {
            if (System.IO.File.Exists(m_strCmdFileSpec))
            {
                System.IO.File.Delete(m_strCmdFileSpec);
            }
        }
        catch
        {
            iResult = -4;
        }
        return iResult;
    }


    public String getActualActionText
    {
      get { return m_strActualAction; }
    }
    public int getActualActionID
    {
      get { return m_iActualActionNr; }
    }
  }

}
