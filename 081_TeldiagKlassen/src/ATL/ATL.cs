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
	[NativeCppClass] [StructLayout(LayoutKind.Sequential, Size = 8)] internal struct CSimpleStringT { private long m_pszData; }
	[NativeCppClass] [StructLayout(LayoutKind.Sequential, Size = 8)] internal struct HeapBufferPtr { private long m_p; }

	// The trace categories (one type each), created from their category name.
	[NativeCppClass] [StructLayout(LayoutKind.Sequential, Size = 8)] internal struct TraceCategory01 { private long m_nCategory; }
	[NativeCppClass] [StructLayout(LayoutKind.Sequential, Size = 8)] internal struct TraceCategory02 { private long m_nCategory; }
	[NativeCppClass] [StructLayout(LayoutKind.Sequential, Size = 8)] internal struct TraceCategory03 { private long m_nCategory; }
	[NativeCppClass] [StructLayout(LayoutKind.Sequential, Size = 8)] internal struct TraceCategory04 { private long m_nCategory; }
	[NativeCppClass] [StructLayout(LayoutKind.Sequential, Size = 8)] internal struct TraceCategory05 { private long m_nCategory; }
	[NativeCppClass] [StructLayout(LayoutKind.Sequential, Size = 8)] internal struct TraceCategory06 { private long m_nCategory; }
	[NativeCppClass] [StructLayout(LayoutKind.Sequential, Size = 8)] internal struct TraceCategory07 { private long m_nCategory; }
	[NativeCppClass] [StructLayout(LayoutKind.Sequential, Size = 8)] internal struct TraceCategory08 { private long m_nCategory; }
	[NativeCppClass] [StructLayout(LayoutKind.Sequential, Size = 8)] internal struct TraceCategory09 { private long m_nCategory; }
	[NativeCppClass] [StructLayout(LayoutKind.Sequential, Size = 8)] internal struct TraceCategory10 { private long m_nCategory; }
	[NativeCppClass] [StructLayout(LayoutKind.Sequential, Size = 8)] internal struct TraceCategory11 { private long m_nCategory; }
	[NativeCppClass] [StructLayout(LayoutKind.Sequential, Size = 8)] internal struct TraceCategory12 { private long m_nCategory; }
	[NativeCppClass] [StructLayout(LayoutKind.Sequential, Size = 8)] internal struct TraceCategory13 { private long m_nCategory; }
	[NativeCppClass] [StructLayout(LayoutKind.Sequential, Size = 8)] internal struct TraceCategory14 { private long m_nCategory; }
	[NativeCppClass] [StructLayout(LayoutKind.Sequential, Size = 8)] internal struct TraceCategory15 { private long m_nCategory; }
	[NativeCppClass] [StructLayout(LayoutKind.Sequential, Size = 8)] internal struct TraceCategory16 { private long m_nCategory; }
	[NativeCppClass] [StructLayout(LayoutKind.Sequential, Size = 8)] internal struct TraceCategory17 { private long m_nCategory; }
	[NativeCppClass] [StructLayout(LayoutKind.Sequential, Size = 8)] internal struct TraceCategory18 { private long m_nCategory; }
	[NativeCppClass] [StructLayout(LayoutKind.Sequential, Size = 8)] internal struct TraceCategory19 { private long m_nCategory; }
	[NativeCppClass] [StructLayout(LayoutKind.Sequential, Size = 8)] internal struct TraceCategory20 { private long m_nCategory; }
	[NativeCppClass] [StructLayout(LayoutKind.Sequential, Size = 8)] internal struct TraceCategory21 { private long m_nCategory; }
	[NativeCppClass] [StructLayout(LayoutKind.Sequential, Size = 8)] internal struct TraceCategory22 { private long m_nCategory; }
	[NativeCppClass] [StructLayout(LayoutKind.Sequential, Size = 8)] internal struct TraceCategory23 { private long m_nCategory; }

	namespace ATLImplementationDetails
	{
		[NativeCppClass] [StructLayout(LayoutKind.Sequential, Size = 1)] internal struct CAtlStringMgrStaticInitializer { private byte unused; }
	}
}
