/*
 * Wraps the native printer list: the constructor sets the import path and caches the printer count
 * once, and GetPrinterInfo copies a PrinterInfo into unmanaged memory, lets the native call fill
 * it by index, and copies it back.
 */
using System;
using System.Runtime.InteropServices;

namespace UtilityClass
{
	public class ConfigedPrinter
	{
		private ushort m_PrinterCounts;
		[DllImport("tsilbprv.dll", CallingConvention=CallingConvention.Cdecl)]
		private static extern ushort PrinterCount();
		[DllImport("tsilbprv.dll", CallingConvention=CallingConvention.Cdecl)]
		private static extern IntPtr GetPrtInfoByIndex(ushort index,IntPtr  pPrinterInfo);

		public ushort PrinterCounts
		{
			get 
			{
				return m_PrinterCounts;
			}
		}


		public ConfigedPrinter()
		{
			Utility.setDllImportPath();            
			m_PrinterCounts = PrinterCount();
		}


		public bool GetPrinterInfo(ushort index,ref PrinterInfo PrtInfomation)
		{
			IntPtr prtInfoPtr;

			prtInfoPtr = Marshal.AllocHGlobal(Marshal.SizeOf(PrtInfomation));
            Marshal.StructureToPtr(PrtInfomation, prtInfoPtr, false);

			// A zero return means no printer at that index; the caller's struct is left as it was
			// and false returned.
			if(IntPtr.Zero == GetPrtInfoByIndex(index,prtInfoPtr))
			{
				Marshal.FreeHGlobal(prtInfoPtr);
				return false;
			}
			else
			{
				PrtInfomation = (PrinterInfo)Marshal.PtrToStructure(prtInfoPtr,typeof(PrinterInfo));
				Marshal.FreeHGlobal(prtInfoPtr);
				return true;
			}

		}

	
	}

}
