using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

// The ATL classes that the mixed-mode half of the library keeps in native memory. Module1 reads
// and writes them through their first pointer-sized field only; the rest belongs to native code.
namespace ATL
{
	[NativeCppClass] [StructLayout(LayoutKind.Sequential, Size = 48)] internal struct CAtlComModule { private long m_nLockCnt; }
	[NativeCppClass] [StructLayout(LayoutKind.Sequential, Size = 4)] internal struct CAtlException { private int m_hr; }
	[NativeCppClass] [StructLayout(LayoutKind.Sequential, Size = 40)] internal struct CComCriticalSection { private long m_sec; }
	[NativeCppClass] [StructLayout(LayoutKind.Sequential, Size = 8)] internal struct CComBSTR { private long m_str; }
	[NativeCppClass] [StructLayout(LayoutKind.Sequential, Size = 24)] internal struct CComVariant { private long vt; }
	[NativeCppClass] [StructLayout(LayoutKind.Sequential, Size = 8)] internal struct CHandle { private long m_h; }
	[NativeCppClass] [StructLayout(LayoutKind.Sequential, Size = 1)] internal struct CAtlReleaseManagedClassFactories { private byte unused; }
	[NativeCppClass] [StructLayout(LayoutKind.Sequential, Size = 8)] internal struct IAtlStringMgr { private long vtable; }
	[NativeCppClass] [StructLayout(LayoutKind.Sequential, Size = 16)] internal struct CAtlStringMgr { private long vtable; }
	[NativeCppClass] [StructLayout(LayoutKind.Sequential, Size = 32)] internal struct CNilStringData { private long pStringMgr; }
	[NativeCppClass] [StructLayout(LayoutKind.Sequential, Size = 24)] internal struct CStringData { private long pStringMgr; }
	[NativeCppClass] [StructLayout(LayoutKind.Sequential, Size = 8)] internal struct CTime { private long m_time; }
	[NativeCppClass] [StructLayout(LayoutKind.Sequential, Size = 8)] internal struct CFileTimeSpan { private long m_nSpan; }
	[NativeCppClass] [StructLayout(LayoutKind.Sequential, Size = 8)] internal struct nu { private long m_pszData; }
	[NativeCppClass] [StructLayout(LayoutKind.Sequential, Size = 8)] internal struct op { private long m_p; }

	// The trace categories (one type each), created from their category name.
	[NativeCppClass] [StructLayout(LayoutKind.Sequential, Size = 8)] internal struct pc { private long m_nCategory; }
	[NativeCppClass] [StructLayout(LayoutKind.Sequential, Size = 8)] internal struct pe { private long m_nCategory; }
	[NativeCppClass] [StructLayout(LayoutKind.Sequential, Size = 8)] internal struct pg { private long m_nCategory; }
	[NativeCppClass] [StructLayout(LayoutKind.Sequential, Size = 8)] internal struct pi { private long m_nCategory; }
	[NativeCppClass] [StructLayout(LayoutKind.Sequential, Size = 8)] internal struct pk { private long m_nCategory; }
	[NativeCppClass] [StructLayout(LayoutKind.Sequential, Size = 8)] internal struct pm { private long m_nCategory; }
	[NativeCppClass] [StructLayout(LayoutKind.Sequential, Size = 8)] internal struct po { private long m_nCategory; }
	[NativeCppClass] [StructLayout(LayoutKind.Sequential, Size = 8)] internal struct pq { private long m_nCategory; }
	[NativeCppClass] [StructLayout(LayoutKind.Sequential, Size = 8)] internal struct ps { private long m_nCategory; }
	[NativeCppClass] [StructLayout(LayoutKind.Sequential, Size = 8)] internal struct pu { private long m_nCategory; }
	[NativeCppClass] [StructLayout(LayoutKind.Sequential, Size = 8)] internal struct pw { private long m_nCategory; }
	[NativeCppClass] [StructLayout(LayoutKind.Sequential, Size = 8)] internal struct py { private long m_nCategory; }
	[NativeCppClass] [StructLayout(LayoutKind.Sequential, Size = 8)] internal struct qa { private long m_nCategory; }
	[NativeCppClass] [StructLayout(LayoutKind.Sequential, Size = 8)] internal struct qc { private long m_nCategory; }
	[NativeCppClass] [StructLayout(LayoutKind.Sequential, Size = 8)] internal struct qe { private long m_nCategory; }
	[NativeCppClass] [StructLayout(LayoutKind.Sequential, Size = 8)] internal struct qg { private long m_nCategory; }
	[NativeCppClass] [StructLayout(LayoutKind.Sequential, Size = 8)] internal struct qi { private long m_nCategory; }
	[NativeCppClass] [StructLayout(LayoutKind.Sequential, Size = 8)] internal struct qk { private long m_nCategory; }
	[NativeCppClass] [StructLayout(LayoutKind.Sequential, Size = 8)] internal struct qm { private long m_nCategory; }
	[NativeCppClass] [StructLayout(LayoutKind.Sequential, Size = 8)] internal struct qo { private long m_nCategory; }
	[NativeCppClass] [StructLayout(LayoutKind.Sequential, Size = 8)] internal struct qq { private long m_nCategory; }
	[NativeCppClass] [StructLayout(LayoutKind.Sequential, Size = 8)] internal struct qs { private long m_nCategory; }
	[NativeCppClass] [StructLayout(LayoutKind.Sequential, Size = 8)] internal struct qu { private long m_nCategory; }

	namespace ATLImplementationDetails
	{
		[NativeCppClass] [StructLayout(LayoutKind.Sequential, Size = 1)] internal struct CAtlStringMgrStaticInitializer { private byte unused; }
	}
}
