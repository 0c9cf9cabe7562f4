/*
 * Reports facts about the running Windows system: version family, server or workstation, processor
 * architecture, Terminal Services setup and the current session. The constructor reads version
 * data once through GetVersionEx into osvi, and every version property compares its major, minor
 * and product type fields. Architecture and session data are queried anew from native calls on
 * each property read. With a major version below 5, osvi stays zero-filled, so all version checks
 * return false and WindowsNTor9x is true.
 */
using System.Runtime.InteropServices;
using System;
using System.Security;
using System.Security.Permissions;


namespace UtilityClass
{
    public class RunningOSVersion
    {
        #region enums

        /// <summary>
        /// Implicit values 0 to 16 follow the Windows enum order, so members must not be reordered;
        /// only WTSSessionId is used.
        /// </summary>
        enum WTS_INFO_CLASS
        {
            WTSInitialProgram,
            WTSApplicationName,
            WTSWorkingDirectory,
            WTSOEMId,
            WTSSessionId,
            WTSUserName,
            WTSWinStationName,
            WTSDomainName,
            WTSConnectState,
            WTSClientBuildNumber,
            WTSClientName,
            WTSClientDirectory,
            WTSClientProductId,
            WTSClientHardwareId,
            WTSClientAddress,
            WTSClientDisplay,
            WTSClientProtocolType
        }

        #endregion

        #region consts

        /// <summary>
        /// Architecture codes from GetNativeSystemInfo; OSIs64Bit treats IA64, AMD64 and
        /// IA32_ON_WIN64 as 64-bit.
        /// </summary>
        const ushort PROCESSOR_ARCHITECTURE_INTEL = 0;
        const ushort PROCESSOR_ARCHITECTURE_IA64 = 6;
        const ushort PROCESSOR_ARCHITECTURE_AMD64 = 9;
        const ushort PROCESSOR_ARCHITECTURE_IA32_ON_WIN64 = 10;
        const ushort PROCESSOR_ARCHITECTURE_UNKNOWN = 0xFFFF;
        const int WTS_CURRENT_SERVER_HANDLE = -1;
        const byte VER_NT_WORKSTATION = 1;
        /// <summary>
        /// Suite mask flags tested by TerminalServicesIsInstalled and
        /// TerminalServicesApplicationServer.
        /// </summary>
        const uint VER_SUITE_TERMINAL = 0x00000010;
        const uint VER_SUITE_SINGLEUSERTS = 0x00000100;

        #endregion

        /// <summary>
        /// Set only when the first version query reports a major version below 5.
        /// </summary>
        bool windowsNTOr9x;
        OSVERSIONINFOEX osvi = new OSVERSIONINFOEX();
        /// <summary>
        /// Overwritten by ProcessorArch and OSIs64Bit on each read; its starting value is never
        /// returned.
        /// </summary>
        ushort processorarch = 2;

        /// <summary>
        /// Mirrors the union at the start of SYSTEM_INFO: the architecture shares the first two
        /// bytes of dwOemId.
        /// </summary>
        [StructLayout(LayoutKind.Explicit)]
        struct _PROCESSOR_INFO_UNION
        {
            [FieldOffset(0)]
            internal uint dwOemId;
            [FieldOffset(0)]
            internal ushort wProcessorArchitecture;
            [FieldOffset(2)]
            internal ushort wReserved;
        }

        #region structs

        /// <summary>
        /// Used only for its size: the constructor's first query passes this smaller size so only
        /// the base version fields are requested.
        /// </summary>
        [StructLayout(LayoutKind.Sequential)]
        struct OSVERSIONINFO
        {
            public uint dwOSVersionInfoSize;
            public uint dwMajorVersion;
            public uint dwMinorVersion;
            public uint dwBuildNumber;
            public uint dwPlatformId;
            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 128)]
            public string szCSDVersion;
        };

        [StructLayout(LayoutKind.Sequential)]
        struct OSVERSIONINFOEX
        {
            public uint dwOSVersionInfoSize;
            public uint dwMajorVersion;
            public uint dwMinorVersion;
            public uint dwBuildNumber;
            public uint dwPlatformId;
            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 128)]
            public string szCSDVersion;
            public ushort wServicePackMajor;
            public ushort wServicePackMinor;
            public ushort wSuiteMask;
            public byte wProductType;
            public byte wReserved;
        };

        [StructLayout(LayoutKind.Sequential)]
        struct SYSTEM_INFO
        {
            internal _PROCESSOR_INFO_UNION uProcessorInfo; /* union */
            public uint dwPageSize;
            public IntPtr lpMinimumApplicationAddress;
            public IntPtr lpMaximumApplicationAddress;
            public IntPtr dwActiveProcessorMask;
            public uint dwNumberOfProcessors;
            public uint dwProcessorType;
            public uint dwAllocationGranularity;
            public ushort dwProcessorLevel;
            public ushort dwProcessorRevision;
        }

        #endregion

        #region NativeMethods

        [DllImport("kernel32.dll")]
        static extern bool ProcessIdToSessionId(uint dwProcessId,
            out uint pSessionId);

        [DllImport("kernel32.dll")]
        static extern void GetNativeSystemInfo([In] ref SYSTEM_INFO lpSystemInfo);

        [DllImport("kernel32.dll")]
        static extern IntPtr GetCurrentProcess();

        [DllImport("kernel32.dll")]
        static extern uint GetCurrentProcessId();

        [DllImport("kernel32.dll")]
        static extern bool VerifyVersionInfo(
                [In] ref OSVERSIONINFOEX lpVersionInfo,
                uint dwTypeMask,
                ulong dwlConditionMask
                );


        [DllImport("kernel32.dll")]
        static extern ulong VerSetConditionMask(
                ulong dwlConditionMask,
                uint dwTypeBitMask,
                byte dwConditionMask
                );

        [DllImport("kernel32.dll")]
        static extern bool GetVersionEx(
            ref OSVERSIONINFOEX osvi);

        [DllImport("kernel32.dll")]
        static extern uint WTSGetActiveConsoleSessionId();

        [DllImport("Wtsapi32.dll")]
        static extern bool WTSQuerySessionInformation(IntPtr hServer, int sessionId,
            WTS_INFO_CLASS wtsInfoClass, out IntPtr ppBuffer, out uint pBytesReturned);
        [DllImport("Wtsapi32.dll")]
        static extern void WTSFreeMemory(IntPtr memory);

        #endregion

        /// <summary>
        /// Queries twice: first with the basic size to read the major version, then, for version 5
        /// and above, with the full extended size into osvi so service pack, suite mask and product
        /// type are filled too.
        /// </summary>
        public RunningOSVersion()
        {

            OSVERSIONINFOEX ovi = new OSVERSIONINFOEX();
            ovi.dwOSVersionInfoSize = (uint)Marshal.SizeOf(typeof(OSVERSIONINFO));
            GetVersionEx(ref ovi);

            // E.g. major version 4 sets the flag and leaves osvi zeroed.
            if (ovi.dwMajorVersion < 5)
            {
                windowsNTOr9x = true;
                return;
            }

            osvi.dwOSVersionInfoSize = (uint)Marshal.SizeOf(osvi);
            GetVersionEx(ref osvi);

        }
        public bool WindowsNTor9x
        {
            get { return windowsNTOr9x; }
        }

        /// <summary>
        /// Version 5.0 workstation only; the server form of 5.0 is Windows2000Server.
        /// </summary>
        public bool Windows2000
        {
            get
            {
                return
                 (osvi.dwMajorVersion == 5) &&
                 (osvi.dwMinorVersion == 0) &&
                 (osvi.wProductType == VER_NT_WORKSTATION);
            }
        }
        /// <summary>
        /// Matches 5.1 regardless of product type.
        /// </summary>
        public bool WindowsXP
        {
            get { return (osvi.dwMajorVersion == 5 && osvi.dwMinorVersion == 1); }
        }

        /// <summary>
        /// Version 5.2 with a workstation product type; 5.2 on a server reports WindowsServer2003
        /// instead.
        /// </summary>
        public bool WindowsXPx64
        {
            get {
                return
                 (osvi.dwMajorVersion == 5) &&
                 (osvi.dwMinorVersion == 2) &&
                 (osvi.wProductType == VER_NT_WORKSTATION);
            }
        }

        /// <summary>
        /// Version 6.0 workstation; 6.0 servers report WindowsLonghornServer.
        /// </summary>
        public bool WindowsVista
        {
            get {
                return (osvi.dwMajorVersion == 6) &&
                (osvi.dwMinorVersion == 0) &&
                (osvi.wProductType == VER_NT_WORKSTATION);
            }
        }

        public bool Windows2000Server
        {
            get { return
                 (osvi.dwMajorVersion == 5) &&
                 (osvi.dwMinorVersion == 0) &&
                 (osvi.wProductType != VER_NT_WORKSTATION); }
        }

        public bool WindowsServer2003
        {
            get
            {
                return (osvi.dwMajorVersion == 5) &&
                (osvi.dwMinorVersion == 2) &&
                (osvi.wProductType != VER_NT_WORKSTATION);
            }
        }

        public bool WindowsLonghornServer
        {
            get
            {
                return (osvi.dwMajorVersion == 6) &&
                (osvi.dwMinorVersion == 0) &&
                (osvi.wProductType != VER_NT_WORKSTATION);
            }
        }


        /// <summary>
        /// Queries on every read; GetNativeSystemInfo reports the machine's native architecture
        /// even to a 32-bit process on 64-bit Windows.
        /// </summary>
        public ushort ProcessorArch
        {
            get
            {
                SYSTEM_INFO si = new SYSTEM_INFO();
                GetNativeSystemInfo(ref si);
                processorarch = si.uProcessorInfo.wProcessorArchitecture;
                return processorarch;
            }
        }

        /// <summary>
        /// Queries the system only for 5.2 releases or major version 6 and above; older versions
        /// return false without a query. E.g. AMD64 (9) gives true, INTEL (0) false.
        /// </summary>
        public bool OSIs64Bit
        {
            get
            {
                if (this.WindowsXPx64 || WindowsServer2003 || osvi.dwMajorVersion >= 6)
                {
                    SYSTEM_INFO si = new SYSTEM_INFO();
                    GetNativeSystemInfo(ref si);

                    processorarch = si.uProcessorInfo.wProcessorArchitecture;

                    switch (si.uProcessorInfo.wProcessorArchitecture)
                    {
                        case PROCESSOR_ARCHITECTURE_IA64:
                        case PROCESSOR_ARCHITECTURE_AMD64:
                        case PROCESSOR_ARCHITECTURE_IA32_ON_WIN64:
                            return true;
                        default:
                            return false;
                    }

                }

                return false;

            }
        }

        /// <summary>
        /// True only on server versions 5.0, 5.2 and 6.0 where the terminal suite bit is set and
        /// the single-user bit is clear; e.g. mask 0x110 has both bits and gives false.
        /// </summary>
        public bool TerminalServicesApplicationServer
        {
            get
            {
                if (this.Windows2000Server || this.WindowsServer2003 || this.WindowsLonghornServer)
                {
                    if (TerminalServicesIsInstalled &&
                        ((osvi.wSuiteMask & VER_SUITE_SINGLEUSERTS) != VER_SUITE_SINGLEUSERTS))
                    {
                        return true;
                    }
                }

                return false;
            }

        }

        /// <summary>
        /// Tests the terminal bit alone, so it can be true on workstation versions as well.
        /// </summary>
        public bool TerminalServicesIsInstalled
        {
            get { return ((osvi.wSuiteMask & VER_SUITE_TERMINAL) != 0); }
        }

        /// <summary>
        /// Pre-5 systems count as console. Version 5.0 compares the process session with 0; later
        /// versions compare the session id from Terminal Services with the active console session,
        /// and a failure while reading that id yields true.
        /// </summary>
        public bool RunningOnConsole
        {
            get
            {
                if (this.WindowsNTor9x)
                {
                    return true;
                }
                if (this.Windows2000 || this.Windows2000Server)
                {
                    return SessionID == 0;
                }
                else
                {
                    IntPtr pID = IntPtr.Zero;
                    uint retVal;
                    int sessionID;

                    try
                    {
                        WTSQuerySessionInformation(IntPtr.Zero, WTS_CURRENT_SERVER_HANDLE,
                            WTS_INFO_CLASS.WTSSessionId, out pID, out retVal);

                        // The returned buffer holds the session id as a 32-bit integer.
                        sessionID = Marshal.ReadInt32(pID);
                    }
                    catch
                    {
                        return true;
                    }
                    finally
                    {
                        // Runs on every path, including the early return after an exception.
                        WTSFreeMemory(pID);
                        pID = IntPtr.Zero;
                    }
                  
                    return sessionID == WTSGetActiveConsoleSessionId();
                }
            }
        }

        /// <summary>
        /// The current process's session id, or -1 on pre-5 systems or when the lookup fails.
        /// </summary>
        public int SessionID
        {
            get
            {
                if (!WindowsNTor9x)
                {
                    uint sessionID;
                    uint pID = GetCurrentProcessId();

                    if (ProcessIdToSessionId(pID, out sessionID))
                    {
                        return (int)sessionID;
                    }
                }

                return -1;
            }

        }

    }


}
