/*
 * Enums, callback delegate signatures and a string struct that fix the numeric codes and call
 * shapes shared by the QuaveTo code; they hold no logic of their own.
 */
using Microsoft.VisualBasic;
using Microsoft.Win32;
using System;

namespace QuaveTo
{
	public enum OpcSeverityLevel
	{
		Minimum = 1,
		/// <summary>
		/// Minimum and Low share the value 1, so turning 1 back into a name can give either one;
		/// the bands start at 1, 201, 401, 601 and 801, and the top is 1000.
		/// </summary>
		Low = 1,
		MediumLow = 201,
		Medium = 401,
		MediumHigh = 601,
		High = 801,
		Maximum = 1000,
	}
	public enum OpcServerState : int
	{
		OPC_STATUS_RUNNING = 1,
		/// <summary>
		/// Values after RUNNING count up from 1, so COMM_FAULT is 6.
		/// </summary>
		OPC_STATUS_FAILED,
		OPC_STATUS_NOCONFIG,
		OPC_STATUS_SUSPENDED,
		OPC_STATUS_TEST,
		OPC_STATUS_COMM_FAULT,
	}
	[Flags]
	public enum OPCAccess : short
	{
		READABLE = 0x1,
		WRITEABLE = 0x2,
		READWRITEABLE = READABLE | WRITEABLE
	}		
	[Flags]
	public enum OPCBROWSETYPE : int
	{
		OPC_BRANCH = 0x1,
		OPC_LEAF = 0x2,
		/// <summary>
		/// OPC_FLAT is 3, the same as OPC_BRANCH | OPC_LEAF.
		/// </summary>
		OPC_FLAT = 0x3
	}
	[Flags()]
	public enum OPCQuality : short
	{
		/// <summary>
		/// BAD is 0, so HasFlag(BAD) is true for every value; SUB_NORMAL 88 is 64 + 16 + 8 and
		/// LOCAL_OVERRIDE 216 is 192 + 24.
		/// </summary>
		BAD = 0,
		UNCERTAIN = 64,   // 2^6
		GOOD = 192,       // 2^7 + 2^6
		CONFIG_ERROR = 4, // 2^2
		NOT_CONNECTED = 8, // 2^3
		DEVICE_FAILURE = 12, // 2^3 + 2^2
		SENSOR_FAILURE = 16,  // 2^4
		LAST_KNOWN = 20,  // 2^4 + 2^2
		COMM_FAILURE = 24,  // 2^4 + 2^3
		OUT_OF_SERVICE = 28,  // 2^4 + 2^3 + 2^2
		LAST_USABLE = 68, // 2^6 + 2^2
		SENSOR_CAL = 80,  // 2^6 + 2^4
		EGU_EXCEEDED = 84, // 2^6 + 2^4 + 2^2
		SUB_NORMAL = 88,
		LOCAL_OVERRIDE = 216
	}
	public enum OPCBROWSEDIRECTION : int
	{
		OPC_BROWSE_UP = 1,
		OPC_BROWSE_DOWN,
		OPC_BROWSE_TO
	}
	public enum OPCV3BrowseType : int
	{
		OPC_BROWSE_FILTER_ALL = 1,
		OPC_BROWSE_FILTER_BRANCHES,
		OPC_BROWSE_FILTER_ITEMS,
	}
	[Flags()]
	public enum OPCV3NodeType : int
	{
		OPC_BROWSE_HASCHILDREN = 1,
		/// <summary>
		/// The implicit value 2 is the bit after HASCHILDREN, so a node that is both gives 3.
		/// </summary>
		OPC_BROWSE_ISITEM
	}
	public enum ValidateReason
	{
		ValidateItems,
		AddItems,
		Read,
		Write,
		QueryAvailableProperties,
		GetItemProperties,
		GetPropertiesV3,
		LookupItemIDs,
	}
	public enum WriteCacheUpdateHandlingMode
	{
		GenericServer,
		Custom,
	}
	public enum ValidateMode
	{
		UnknownItems,
		Never,
		Always,
	}
	public enum LookupMode
	{
		Generic,
		GenericNoUpdate,
		PluginHandled
	}
	/// <summary>
	/// Each delegate returns an int code, and this one hands back a count and a raw IntPtr through
	/// out parameters.
	/// </summary>
	public delegate int GetRefreshNeed(int mode, int maxAge, out int numHandles, out IntPtr AppItemHandles);
	public delegate int GetServerInfo(out int state, out int instanceCount, out IntPtr groupCount);
	public delegate int GetServerInstanceInfo(int handle, out int num, out IntPtr info);
	public delegate int SetItemValue(int AppItemHandle, object newValue, short quality, DateTime timestamp);
	public delegate void SetServerState(int state);
	public delegate void ShutDownRequest(string reason);
	/// <summary>
	/// A value type, so assigning it copies all seven strings; unset fields are null.
	/// </summary>
	public struct SrvRegDef
	{
		public string ClsidServer;
		public string ClsidApp;
		public string PrgidServer;
		public string PrgidCurrServer;
		public string NameServer;
		public string NameCurrServer;
		public string CompanyName;
	}
}
