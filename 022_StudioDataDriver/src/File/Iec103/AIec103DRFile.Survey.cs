using System;
using System.Diagnostics;
using System.IO;
using Studio.Data.Driver.IEC103DllWrapper;
using Studio.Data.Driver.Iec103;

namespace Studio.Data.Driver.File.Iec103
{
	/// <summary>
	/// The disturbance records of the device: their list (the event survey of the bridge) and
	/// the writing of one record as COMTRADE.
	/// </summary>
	public partial class AIec103DRFile
	{
		private const int MaxInfoLength = 256;

		/// <summary>
		/// Reads the list of disturbance records from the device into Collection, through a file
		/// of the device's data model; returns 0 when listed.
		/// </summary>
		public override int Download()
		{
			DisposeEventSurvey();
			if (InitEventSurvey() != 0)
			{
				Collection.Clear();
				return -1;
			}
			return ReadDisturbancesList();
		}

		/// <summary>
		/// Opens a file of the device's data model and the bridge's event survey on it; returns 0
		/// when the survey is ready.
		/// </summary>
		public unsafe int InitEventSurvey()
		{
			sbyte* pcType = Module1.ToAnsiString(Type);
			sbyte* pcModel = Module1.ToAnsiString(Model);
			sbyte* pcLanguage = Module1.ToAnsiString(Language);
			sbyte* pcDataModel = string.IsNullOrEmpty(m_strExternalDatamodelPath) ? null : Module1.ToAnsiString(m_strExternalDatamodelPath);
			int iResult;
			try
			{
				AIec103FileDll.Iec103SetExternalDatamodelPath(pcDataModel);
				fixed (int* pProgress = &m_iProgress, pCancel = &m_iCancel)
				{
					m_iFileId = AIec103FileDll.Iec103NewFile2C(pcType, pcModel, pcLanguage, pProgress, pCancel);
				}
				if (m_iFileId <= 0)
				{
					Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103DRFile::InitEventSurvey(): Iec103NewFile2C() failed [" + m_iFileId + "].");
					m_iFileId = -1;
					return -1;
				}

				void* pEventSurvey = null;
				iResult = AIec103FileDll.Iec103CreateEventSurvey(m_iFileId, &pEventSurvey);
				if (iResult != 0 || pEventSurvey == null)
				{
					Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103DRFile::InitEventSurvey(): Iec103CreateEventSurvey() failed [" + iResult + "].");
					AIec103FileDll.Iec103ReleaseData(m_iFileId);
					m_iFileId = -1;
					return -1;
				}
				m_pEventSurvey = pEventSurvey;
			}
			finally
			{
				Module1.FreeAnsiString(pcType);
				Module1.FreeAnsiString(pcModel);
				Module1.FreeAnsiString(pcLanguage);
				Module1.FreeAnsiString(pcDataModel);
			}

			return 0;
		}

		/// <summary>
		/// Reads the list of disturbance records from the device into Collection through the event
		/// survey; returns 0 when listed.
		/// </summary>
		public unsafe int ReadDisturbancesList()
		{
			Collection.Clear();
			if (m_pEventSurvey == null)
			{
				return -1;
			}
			int iResult = AIec103FileDll.Iec103GetDisturbancesList(m_pEventSurvey);
			if (iResult != 0)
			{
				Debug.WriteLine("Studio::Data::Driver::File::Iec103::AIec103DRFile::ReadDisturbancesList(): Iec103GetDisturbancesList() failed [" + iResult + "].");
				return -1;
			}

			int count = AIec103FileDll.Iec103GetDisturbancesCount(m_pEventSurvey);
			sbyte* szInfo = stackalloc sbyte[MaxInfoLength + 1];
			for (int i = 0; i < count; i++)
			{
				int iNr = 0;
				ushort usStatus = 0;
				szInfo[0] = 0;
				if (AIec103FileDll.Iec103GetDisturbancInfo(m_pEventSurvey, i, &iNr, szInfo, MaxInfoLength, &usStatus) == 0)
				{
					AIec103DR pDR = new AIec103DR();
					pDR.Idx = i;
					pDR.ID = iNr;
					pDR.Title = new string(szInfo);
					pDR.Status = usStatus;
					Collection.Add(pDR);
				}
			}
			return 0;
		}

		/// <summary>
		/// Writes one record of the list as COMTRADE to FilePath\FileName in the format chosen by
		/// FileFormatAsText; returns the bridge's code (0 when written).
		/// </summary>
		public override unsafe int WriteSingleDR(IDisturbance pDR, bool bExtract)
		{
			AIec103DR pIec103DR = pDR as AIec103DR;
			if (null == pIec103DR || m_pEventSurvey == null)
			{
				return -1;
			}

			sbyte* pcFileName = Module1.ToAnsiString(Path.Combine(FilePath, FileName));
			sbyte* pcUserComment = Module1.ToAnsiString(m_strUserComment ?? string.Empty);
			try
			{
				fixed (int* pProgress = &m_iProgress, pCancel = &m_iCancel)
				{
					m_ErrorCode = AIec103FileDll.Iec103WriteSingleDR(m_pEventSurvey, pIec103DR.Idx, pcFileName, m_iIec103ComTradeFormat, pcUserComment, pProgress, pCancel);
				}
			}
			finally
			{
				Module1.FreeAnsiString(pcFileName);
				Module1.FreeAnsiString(pcUserComment);
			}
			return m_ErrorCode;
		}
	}
}
