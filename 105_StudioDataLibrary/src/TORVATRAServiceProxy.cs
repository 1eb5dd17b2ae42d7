/*
 * Reaches a COM service, named by the ProgID constant, through late-bound reflection calls. Every
 * call goes through CallServiceMethod, which looks up the type, creates a fresh service object,
 * invokes the named method and turns any exception into a logged error and a null result. Each
 * public wrapper converts that null into its own fallback (null, false, -1 or the localized
 * "Unknown") and otherwise casts the reply. The singleton holds no state, and ReadIndex and
 * GetFileSupplier are static.
 */
using System;
using System.Collections.Generic;
using Melrovex.Common;
using Melrovex.Common.ServiceObjects;
using Melrovex.Globalization;
using Studio.Logger;
namespace Studio.Data.Library
{
	public class TORVATRAServiceProxy
	{
		private static TORVATRAServiceProxy _instance;
		private static object lockObject = new object();
		private const string ServiceTypeName = "TORVATRA.EnterpriseServices.IndexReaderCOMService.SE";
		/// <summary>
		/// Double-checked locking: the unlocked null test skips the lock once the instance exists.
		/// The second test inside the lock stops two threads that both saw null from each creating
		/// an instance.
		/// </summary>
		public static TORVATRAServiceProxy Instance
		{
			get
			{
				if (TORVATRAServiceProxy._instance == null)
				{
					lock (TORVATRAServiceProxy.lockObject)
					{
						if (TORVATRAServiceProxy._instance == null)
						{
							TORVATRAServiceProxy._instance = new TORVATRAServiceProxy();
						}
					}
				}
				return TORVATRAServiceProxy._instance;
			}
		}
		public bool IsComServiceAvailable
		{
			get
			{
				bool result;
				try
				{
					// True when the type looked up from the ProgID is visible outside its
					// assembly. Any exception during the lookup or the property read, including
					// one caused by a null type, yields false instead of propagating.
					result = Jet.OleDb.ComActivation.GetTypeFromProgID("TORVATRA.EnterpriseServices.IndexReaderCOMService.SE").IsVisible;
				}
				catch
				{
					result = false;
				}
				return result;
			}
		}
		private TORVATRAServiceProxy()
		{
		}
		/// <summary>
		/// Creates a new service object for every call, so nothing is reused between calls.
		/// GetMethod matches by name only, so the parameters must fit the method's signature in
		/// count and order; a null array suits parameterless methods. An unresolved type, a missing
		/// or overloaded method name, or an exception inside the service all land in the catch. The
		/// catch logs the method name and returns null, so callers cannot tell a failed call from a
		/// null reply.
		/// </summary>
		private static object CallServiceMethod(string methodName, object[] parameters)
		{
			object result;
			try
			{
				Type typeFromProgID = Jet.OleDb.ComActivation.GetTypeFromProgID("TORVATRA.EnterpriseServices.IndexReaderCOMService.SE");
				object obj = Activator.CreateInstance(typeFromProgID);
				result = typeFromProgID.GetMethod(methodName).Invoke(obj, parameters);
			}
			catch (Exception)
			{
				string message = string.Format("Call to Data Model Manager COM+ service ({0})failed while attempting to invoke method {1}().", "TORVATRA.EnterpriseServices.IndexReaderCOMService.SE", methodName);
				EventLogger.Instance.WriteError(message);
				result = null;
			}
			return result;
		}
		/// <summary>
		/// Same pattern as CallServiceMethod for reading a public property by name: it creates a
		/// new service object per read and returns null with a logged error on any failure.
		/// </summary>
		private static object GetServiceProperty(string propertyName)
		{
			object result;
			try
			{
				Type typeFromProgID = Jet.OleDb.ComActivation.GetTypeFromProgID("TORVATRA.EnterpriseServices.IndexReaderCOMService.SE");
				object obj = Activator.CreateInstance(typeFromProgID);
				result = typeFromProgID.GetProperty(propertyName).GetValue(obj, null);
			}
			catch (Exception)
			{
				string message = string.Format("Call to Data Model Manager COM+ service ({0}) failed while attempting to invoke method GetServiceProperty({1}).", "TORVATRA.EnterpriseServices.IndexReaderCOMService.SE", propertyName);
				EventLogger.Instance.WriteError(message);
				result = null;
			}
			return result;
		}
		public static void ReadIndex()
		{
			// The result is discarded, and any failure is only logged.
			TORVATRAServiceProxy.CallServiceMethod("ReadIndex", null);
		}
		public static string GetFileSupplier(string language, string filePath)
		{
			// A null result, whether from a failed call or from the service itself, becomes the
			// localized "Unknown". Any other value is cast with (string), so a non-string reply
			// throws InvalidCastException to the caller.
			object obj = TORVATRAServiceProxy.CallServiceMethod("GetFileSupplier", new object[]
			{
				language,
				filePath
			});
			string result;
			if (obj == null)
			{
				result = LanguageResources.GetString("Unknown");
			}
			else
			{
				result = (string)obj;
			}
			return result;
		}
		/// <summary>
		/// Gives the reply as a string, or null when the call fails or the reply is not a string;
		/// IsWinServiceStarted uses it as a round-trip probe.
		/// </summary>
		private string Echo(string testMessage)
		{
			object obj = TORVATRAServiceProxy.CallServiceMethod("Echo", new object[]
			{
				testMessage
			});
			string result;
			if (obj == null)
			{
				result = null;
			}
			else
			{
				result = (obj as string);
			}
			return result;
		}
		public string ExportStudioDataModels(string language, List<DeviceInfoObject> devices, string filePathIn)
		{
			object obj = TORVATRAServiceProxy.CallServiceMethod("ExportStudioDataModels", new object[]
			{
				language,
				devices,
				filePathIn
			});
			string result;
			if (obj == null)
			{
				result = null;
			}
			else
			{
				result = (obj as string);
			}
			return result;
		}
		public string ImportStudioDataModels(string language, string filePathIn)
		{
			object obj = TORVATRAServiceProxy.CallServiceMethod("ImportStudioDataModels", new object[]
			{
				language,
				filePathIn
			});
			string result;
			if (obj == null)
			{
				result = null;
			}
			else
			{
				result = (obj as string);
			}
			return result;
		}
		public string UpdateStudioDataModels(string language, List<DeviceInfoObject> modelNumbers)
		{
			object obj = TORVATRAServiceProxy.CallServiceMethod("UpdateStudioDataModels", new object[]
			{
				language,
				modelNumbers
			});
			string result;
			if (obj == null)
			{
				result = null;
			}
			else
			{
				result = (obj as string);
			}
			return result;
		}
		/// <summary>
		/// False doubles as the failure value, so a failed call reads the same as a false reply.
		/// </summary>
		public bool IsOperationRunning(string operationId)
		{
			object obj = TORVATRAServiceProxy.CallServiceMethod("IsOperationRunning", new object[]
			{
				operationId
			});
			bool result;
			if (obj == null)
			{
				result = false;
			}
			else
			{
				result = (bool)obj;
			}
			return result;
		}
		public string CancelOperation(string operationId)
		{
			object obj = TORVATRAServiceProxy.CallServiceMethod("CancelOperation", new object[]
			{
				operationId
			});
			string result;
			if (obj == null)
			{
				result = null;
			}
			else
			{
				result = (obj as string);
			}
			return result;
		}
		/// <summary>
		/// A non-null reply is cast with (string) rather than as, so a non-string reply throws
		/// instead of becoming null.
		/// </summary>
		public string CheckAccessToRemotePath(string language, string path)
		{
			object obj = TORVATRAServiceProxy.CallServiceMethod("CheckAccessToRemotePath", new object[]
			{
				language,
				path
			});
			string result;
			if (obj == null)
			{
				result = null;
			}
			else
			{
				result = (string)obj;
			}
			return result;
		}
		public string GetCheckingSourceNameOrPath(string operationId)
		{
			object obj = TORVATRAServiceProxy.CallServiceMethod("GetCheckingSourceNameOrPath", new object[]
			{
				operationId
			});
			string result;
			if (obj == null)
			{
				result = null;
			}
			else
			{
				result = (obj as string);
			}
			return result;
		}
		public string CheckAccessToAutoRemoteServer(string language)
		{
			object obj = TORVATRAServiceProxy.CallServiceMethod("CheckAccessToAutoRemoteServer", new object[]
			{
				language
			});
			string result;
			if (obj == null)
			{
				result = null;
			}
			else
			{
				result = (obj as string);
			}
			return result;
		}
		/// <summary>
		/// Forwards all four arguments in this order; a non-string reply throws on the cast.
		/// </summary>
		public string SetServiceUsernameAndPassword(string language, string login, string password, string path)
		{
			object obj = TORVATRAServiceProxy.CallServiceMethod("SetServiceUsernameAndPassword", new object[]
			{
				language,
				login,
				password,
				path
			});
			string result;
			if (obj == null)
			{
				result = null;
			}
			else
			{
				result = (string)obj;
			}
			return result;
		}
		/// <summary>
		/// False is returned both for a failed call and for a false reply.
		/// </summary>
		public bool GetAccessResultByOperationId(string operationId)
		{
			object obj = TORVATRAServiceProxy.CallServiceMethod("GetAccessResultByOperationId", new object[]
			{
				operationId
			});
			bool result;
			if (obj == null)
			{
				result = false;
			}
			else
			{
				result = (bool)obj;
			}
			return result;
		}
		public List<ServiceMessage> GetOperationMessages(string operationId)
		{
			object obj = TORVATRAServiceProxy.CallServiceMethod("GetOperationMessages", new object[]
			{
				operationId
			});
			List<ServiceMessage> result;
			if (obj == null)
			{
				result = null;
			}
			else
			{
				result = (obj as List<ServiceMessage>);
			}
			return result;
		}
		/// <summary>
		/// Null means the call failed or the service replied null; otherwise the boxed reply is
		/// unboxed to the nullable enum.
		/// </summary>
		public OperationState? GetOperationState(string operationId)
		{
			object obj = TORVATRAServiceProxy.CallServiceMethod("GetOperationState", new object[]
			{
				operationId
			});
			OperationState? result;
			if (obj == null)
			{
				result = null;
			}
			else
			{
				result = (OperationState?)obj;
			}
			return result;
		}
		public OperationType? GetOperationType(string operationId)
		{
			object obj = TORVATRAServiceProxy.CallServiceMethod("GetOperationType", new object[]
			{
				operationId
			});
			OperationType? result;
			if (obj == null)
			{
				result = null;
			}
			else
			{
				result = (OperationType?)obj;
			}
			return result;
		}
		public string GetIdOfRunningOperation()
		{
			object obj = TORVATRAServiceProxy.CallServiceMethod("GetIdOfRunningOperation", null);
			string result;
			if (obj == null)
			{
				result = null;
			}
			else
			{
				result = (obj as string);
			}
			return result;
		}
		/// <summary>
		/// -1 is returned when the call fails or the reply is null; any other reply is unboxed to
		/// int.
		/// </summary>
		public int GetOperationProgress(string operationId)
		{
			object obj = TORVATRAServiceProxy.CallServiceMethod("GetOperationProgress", new object[]
			{
				operationId
			});
			int result;
			if (obj == null)
			{
				result = -1;
			}
			else
			{
				result = (int)obj;
			}
			return result;
		}
		public bool IsWinServiceStarted()
		{
			bool result = false;
			try
			{
				// Sends a fixed test string through Echo and reports true only when the same text
				// comes back. If Echo returns null, Equals throws a NullReferenceException, which
				// the catch turns into false, so a failed service call also gives false.
				if (this.Echo("TestMessage").Equals("TestMessage"))
				{
					result = true;
				}
			}
			catch
			{
				result = false;
			}
			return result;
		}
	}
}
