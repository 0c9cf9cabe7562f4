/*
 * Reads a label format file in two ways at once: a native library loads it through lbread into the
 * handle kept in LabelFilePtr, while a BinaryReader walks the same file's property records to fill
 * the printer, description and per-field metadata exposed as properties. The constructor does all
 * loading in a fixed order: open the stream, load the native handle, write the path and simple
 * name into it, read the header block with retrieveLableInfo, then read the field blocks with
 * retrieveFieldInfo, which continues from where the first left the reader. After construction,
 * setFieldValue and CreateJob pass values and job requests to the native handle, which the
 * finalizer releases. FieldInfo holds one field's parsed data and orders fields by prompt order.
 */
using System;
using System.Runtime.InteropServices;
using System.IO;
using System.Text;
using System.Collections; 
using UtilityClass;

namespace LabelInformation
{
	public class LabelInfo
	{
		/// <summary>
		/// Zero until the file-path constructor loads the file; setFieldValue and CreateJob do
		/// nothing while it is zero.
		/// </summary>
		public IntPtr LabelFilePtr;			// Used by the all EasyLabel functions.
		//Constant Definitions.
		private const uint CP_ACP=0;			//default to ANSI code page
		private const uint CP_OEMCP = 1;		//default to OEM code page
		private const uint CP_SYMBOL = 42;		//SYMBOL translations
		private const uint CP_UTF7 = 65000;		//UTF-7 translation
		private const uint CP_UTF8 = 65001;		//UTF-8 translation
		private const uint CP_GB2312 = 936;	//GB2312
		private const uint CP_BIG5 = 950;		//BIG5
		private const uint CP_SHIFTJIS = 932;	//SHIFTJIS
		/// <summary>
		/// Also the batch size that ends key paging: TListKeyOptions is called again only while it
		/// returns exactly this many keys, and each batch buffer holds this many 256-byte slots.
		/// </summary>
		private const uint MAXKEYLIST = 51200;	// ie200kb
		/// <summary>
		/// Property ids matched against the id of each record read from the format file, or passed
		/// to lbsavestr to write a string into the native handle.
		/// </summary>
		private const ushort FID_SUBF		=2;
		private const ushort FID_SUMMARY    =100;
		private const ushort FID_MODELNAME	=110;
		private const ushort FID_DEFAULTPRINTER =111;
		private const ushort FID_DESCRIPTION =101;
		private const ushort FID_FIELDCOM    =200;
		private const ushort FID_NAME	     =205;
		private const ushort FID_VALUELIST	 =208; 
		private const ushort FID_PROMPT1     =210;
		private const ushort FID_PROMPT2     =211;
		private const ushort FID_PROMPT3     =212;
		private const ushort	FID_DBASEKEYS   =229;
		private const ushort	FID_DBASEKEY1   =230;
		private const ushort	FID_DBASEKEY2   =231;
		private const ushort	FID_DBASEKEY3   =232;
		private const ushort FID_COMMENT		=206; 
		private const ushort FID_FORMATPATH         =2001;   
		private const ushort FID_FORMATSIMPLENAME	=2002;
		private const ushort FID_JOBUSERID	        =2102;	/* the user who created the current print job */
		private string m_lableFile="";
		private string m_defaultPrinter="";
		private string m_description="";
		private string m_printerModel="";
		private string m_printerModelName="";		//not implemented
		/// <summary>
		/// Running total of declared block sizes; retrieveFieldInfo stops when it equals the stream
		/// length, so it must stay in step with each block's size field.
		/// </summary>
		private int m_bytesReadFromFMTFile;
		/// <summary>
		/// Open only during the constructor and closed in its finally block, so the retrieve
		/// methods can only run from there.
		/// </summary>
		private BinaryReader m_binReader;
		/// <summary>
		/// Incremented once per field block; the new value also becomes the field's sub-file number
		/// and is what lbset selects before listing key options.
		/// </summary>
		private short m_fieldCount;
		private FieldInfo[] m_fields;
		private string m_prtFamilyCode;
		private string m_prtModel;
		private string m_prtVenderCode;

		[DllImport("tsilbprv.dll", CallingConvention = CallingConvention.Cdecl)]
		public static extern void SetFieldValue(IntPtr fp,Byte[] FieldName,Byte[] FieldValue);

		[DllImport("LabelMan.dll", CallingConvention = CallingConvention.Cdecl)]
		public static extern IntPtr lbread(Byte[] FileName,int all);

		[DllImport("LabelMan.dll", CallingConvention = CallingConvention.Cdecl)]
		public static extern void lbfree(IntPtr fp);

		[DllImport("LabelMan.dll", CallingConvention = CallingConvention.Cdecl)]
		public static extern IntPtr lbset(IntPtr fp,int subfile);

		[DllImport("LabelMan.dll", CallingConvention = CallingConvention.Cdecl)]
		public static extern IntPtr lbsavestr(IntPtr fp,ushort fid,Byte[] FileName);

		[DllImport("tsilbprv.dll", CallingConvention = CallingConvention.Cdecl)]
		public static extern int TListKeyOptions(IntPtr fp,int offset,Byte[] options,ushort keyIndex);

		[DllImport("tsilbprv.dll", CallingConvention = CallingConvention.Cdecl)]
		public static extern int TCreateJob(IntPtr fp,Byte[] desc,Byte[] prtname,int count,int bsize,Byte[] formatname);

		/// <summary>
		/// Used by setFieldValue in two passes: a null output buffer with size 0 returns the byte
		/// count needed, then a second call fills the buffer.
		/// </summary>
		[DllImport("kernel32.dll")]
		private static extern int WideCharToMultiByte(uint CodePage,uint dwFlags,[In,MarshalAs(UnmanagedType.LPWStr)]String lpWideCharStr,int cchWideChar,[Out,MarshalAs(UnmanagedType.LPArray)] Byte[] lpMultiByteStr,int cbMultiByte,IntPtr lpDefaultChar,IntPtr lpUsedDefaultChar);

		public string LableFile
		{
			get 
			{

				return m_lableFile;

			}
			set 
			{

				m_lableFile = value;


			}
		}

		public string DefaultPrinter
		{
			get 
			{

				return m_defaultPrinter;

			}
			set 
			{

				m_defaultPrinter = value;


			}
		}

		public string Description
		{
			get 
			{

				return m_description;

			}
			set 
			{

				m_description = value;


			}
		}
		public string PrinterModel
		{
			get 
			{

				return m_printerModel;

			}
			set 
			{

				m_printerModel = value;


			}
		}
		public string PrinterModelName
		{
			get 
			{

				return m_printerModelName;

			}
			set 
			{

				m_printerModelName = value;


			}
		}
		public short FieldCount
		{
			get 
			{

				return m_fieldCount;

			}
			set 
			{

				m_fieldCount = value;


			}
		}
		public FieldInfo[] Fields
		{
			get 
			{

				return m_fields;

			}
			set 
			{

				m_fields = value;


			}
		}

		public string PrtFamilyCode
		{
			get 
			{

				return m_prtFamilyCode;

			}
			set 
			{

				m_prtFamilyCode = value;


			}

		}
		public string PrtModel
		{
			get 
			{

				return m_prtModel;

			}
			set 
			{

				m_prtModel = value;


			}

		}
		public string PrtVenderCode
		{
			get 
			{

				return m_prtVenderCode;

			}
			set 
			{

				m_prtVenderCode = value;


			}

		}

		/// <summary>
		/// Leaves LabelFilePtr zero and Fields null, so the native-backed methods do nothing on
		/// such an instance.
		/// </summary>
		public LabelInfo()
		{
		}

		/// <summary>
		/// Throws ArgumentNullException on a null path, rethrows a missing file as
		/// FileNotFoundException wrapping the original, and throws a general Exception for an empty
		/// file.
		/// </summary>
		public LabelInfo(string labelFile)
		{
			if (labelFile==null)
				throw new ArgumentNullException("labelFile Argument is null");

            Utility.setDllImportPath();
			//keep the name of the label file that has been loaded.
			m_lableFile = labelFile;

			try
			{
				FileStream fs  =new FileStream(labelFile,FileMode.Open,FileAccess.Read,FileShare.Read);
				m_binReader = new BinaryReader(fs);
				if (m_binReader.BaseStream.Length <= 0)
				{
					m_binReader.Close();
					throw new Exception("Format File is empty!");
				}

				// The native load and the BinaryReader read the same file separately; the reader
				// is still at offset zero here, which retrieveLableInfo relies on.
				LabelFilePtr = lbread(Utility.ConvertToByteArray(labelFile),1);
				lbset(LabelFilePtr,0);
				FileInfo txtFile = new FileInfo(labelFile);
				// Stores the directory with a trailing backslash and the name minus its last four
				// characters, e.g. C:\Labels\ and ship for C:\Labels\ship.fmt, so the name is
				// taken to end in a dot and three letters.
				lbsavestr(LabelFilePtr,FID_FORMATPATH,Utility.ConvertToByteArray(txtFile.Directory.ToString() + "\\"));
				lbsavestr(LabelFilePtr, FID_FORMATSIMPLENAME,Utility.ConvertToByteArray(txtFile.Name.Substring(0,txtFile.Name.Length-4)));
				// Order matters: retrieveFieldInfo starts from the reader position and byte total
				// that retrieveLableInfo leaves behind.
				retrieveLableInfo();
				retrieveFieldInfo();
			}
			catch(FileNotFoundException e)
			{
				throw new FileNotFoundException ("EASYLABEL format: ", e);
			}
			finally
			{
				// Closes the reader on every path; the native handle stays loaded for later calls.
				if (m_binReader != null)
					m_binReader.Close();
			}
		}
		/// <summary>
		/// There is no Dispose, so the native handle lives until the object is collected.
		/// </summary>
		~LabelInfo()
		{
			if (LabelFilePtr != IntPtr.Zero)
				lbfree(LabelFilePtr);
		}

		/// <summary>
		/// Returns silently on a null argument, on a zero handle, and on any exception from
		/// encoding or the native call.
		/// </summary>
		public void setFieldValue(string FieldName,string FieldValue)
		{
			int size;
			byte[] fieldvalue;

			if (FieldName == null || FieldValue == null)
				return ;

			try
			{
				if (LabelFilePtr != IntPtr.Zero)
				{
					size = 0;

					// The first pass returns the UTF-8 length, e.g. 3 bytes for "Aé" (1 for A, 2
					// for é).
					size = WideCharToMultiByte(CP_UTF8,0,FieldValue,FieldValue.Length,null,0,IntPtr.Zero,IntPtr.Zero);
					// Two spare zero bytes past the text keep the value NUL-terminated, since the
					// converter writes no terminator when given an explicit character count.
					fieldvalue = new byte[size + 2];
					size = WideCharToMultiByte(CP_UTF8,0,FieldValue,FieldValue.Length,fieldvalue,size,IntPtr.Zero,IntPtr.Zero);
					SetFieldValue(LabelFilePtr,Utility.ConvertToByteArray(FieldName),fieldvalue);
				}
			}
			catch(Exception)
			{
				//Ignore exception here.
			}
		}

		/// <summary>
		/// Returns 0 without any native call when PrinterName is null or the handle is zero;
		/// otherwise returns TCreateJob's result.
		/// </summary>
		public int CreateJob(string Desc,string PrinterName,int count, int BatchSize,string FormatName,string userName)
		{
		  if (PrinterName == null)
		    return 0;

		  if (LabelFilePtr != IntPtr.Zero)
			{
				// Reselects sub-file 0, the one the constructor writes header strings to, since
				// retrieveFieldInfo may have left a field sub-file selected.
				lbset(LabelFilePtr,0);
				// A null userName still yields the bare prefix, as string concatenation treats
				// null as empty.
				lbsavestr(LabelFilePtr, FID_JOBUSERID,Utility.ConvertToByteArray("NPS_" + userName));
				return TCreateJob(LabelFilePtr,Utility.ConvertToByteArray(Desc),Utility.ConvertToByteArray(PrinterName),count,BatchSize,Utility.ConvertToByteArray(FormatName));

			}

			return 0;
 
		}

		/// <summary>
		/// Reads the header block: an 8-byte block header (its own size, an id, and total block
		/// size cb), then records laid out as size, id and size-4 payload bytes, until the running
		/// size i reaches cb exactly.
		/// </summary>
		private void retrieveLableInfo()
		{
			ushort cbProp,pid;
			int cb,i,cbData;

			cbProp=m_binReader.ReadUInt16();
			pid=m_binReader.ReadUInt16();
			cb=m_binReader.ReadInt32();
			i=cbProp;
			// Added before parsing so retrieveFieldInfo can compare the total with the stream
			// length.
			m_bytesReadFromFMTFile += cb;

			do
			{
				cbProp = m_binReader.ReadUInt16();
				pid = m_binReader.ReadUInt16();
				i += cbProp;
				// cbProp counts its own 4-byte header and strings end in a zero, so for cbProp 12
				// the payload is 8 bytes and the text 7.
				Byte[] pv = m_binReader.ReadBytes(cbProp-4);
				cbData = cbProp - 5;   // exclude 0 at end of string

				switch (pid)
				{
					case FID_DEFAULTPRINTER:
						m_defaultPrinter = Encoding.ASCII.GetString(pv,0,cbData);
						break;

					case FID_MODELNAME:
						m_printerModel = Encoding.ASCII.GetString(pv,0,cbData);
						break;

					case FID_DESCRIPTION:
						m_description = Encoding.ASCII.GetString(pv,0,cbData);
						break;
		
					// The summary record is read at fixed offsets as single ASCII characters; the
					// vendor code stays null when its byte is zero.
					case FID_SUMMARY:
						m_prtFamilyCode = Encoding.ASCII.GetString(pv,35,1);
						m_prtModel = Encoding.ASCII.GetString(pv,36,1);
						if (pv[91] != 0)
						{
							m_prtVenderCode = Encoding.ASCII.GetString(pv,91,1);
						}
						break;
				}
			}
			while (i != cb);
		}

		/// <summary>
		/// Reads field blocks one after another, each with the same header and record layout as the
		/// header block, building one FieldInfo per block until the byte total equals the stream
		/// length.
		/// </summary>
		private void retrieveFieldInfo()
		{

			ushort cbProp,pid;
			int cb,i,cbData;
			ArrayList fieldList = new ArrayList();

			try
			{
				while (true)
				{
					// Compares the summed block sizes, not the reader's actual position, and stops
					// only on an exact match.
					if (m_bytesReadFromFMTFile == m_binReader.BaseStream.Length)
						break;	// end of file
						
					cbProp=m_binReader.ReadUInt16();
					pid=m_binReader.ReadUInt16();
					cb=m_binReader.ReadInt32();
					m_bytesReadFromFMTFile += cb;
					FieldInfo field = new FieldInfo();
					// Pre-increment numbers the first field 1, keeping 0 for the header sub-file.
					field.SubFileNumber = ++m_fieldCount;
					i = cbProp;

					do
					{
						int keysRead;

						cbProp = m_binReader.ReadUInt16();
						pid = m_binReader.ReadUInt16();
						i += cbProp;
						Byte[] pval = m_binReader.ReadBytes(cbProp-4);
						cbData = cbProp - 5;   // exclude 0 at end of string

						switch (pid)
						{
							case FID_FIELDCOM:
								field.Type = Encoding.ASCII.GetString(pval,0,1);
								// The stored byte is halved with integer division, e.g. 7 becomes
								// 3.
								field.PromptOrder = (short)(Convert.ToUInt16(pval[42])/2);
								field.DataType = (short)(Convert.ToUInt16(pval[44]));
								field.Disabled = Convert.ToBoolean(pval[46]);
								field.Source = Encoding.ASCII.GetString(pval,53,1);
								// Maximum length is a little-endian 16-bit value whose bytes
								// depend on Source: 34-35 for M, 22-23 for W, e.g. 0x10 and 0x01
								// give 272; any other source gets 0.
								if(field.Source == "M")
								{
									field.MaxFieldLength = (short)(pval[34] + 256*pval[35]);
								}
								else if(field.Source == "W")
								{
									field.MaxFieldLength = (short)(pval[22] + 256*pval[23]);
								}
								else
								{
									field.MaxFieldLength = 0;
								}
								break;
			
							case FID_PROMPT1:
								field.PromptLine1 = Encoding.ASCII.GetString(pval,0,cbData);
								break;
			
							case FID_PROMPT2:
								field.PromptLine2 = Encoding.ASCII.GetString(pval,0,cbData);
								break;
			
							case FID_PROMPT3:
								field.PromptLine3 = Encoding.ASCII.GetString(pval,0,cbData);
								break;
								

							// Key count and option widths come from this record, so it must come
							// before the key records in the block or their checks see a count of
							// 0.
							case FID_DBASEKEYS:
								field.NumberOfKeys = pval[0];
								field.SearchField1OptionWidth = pval[6];
								field.SearchField2OptionWidth = pval[7];
								field.SearchField3OptionWidth = pval[8];
			
								break;
			
							case FID_DBASEKEY1:
								if (field.NumberOfKeys != 0)
								{
									field.SearchFieldName1 = Encoding.ASCII.GetString(pval,0,cbData);
									// Selects this field's sub-file so TListKeyOptions lists this
									// field's options.
									lbset(LabelFilePtr,FieldCount);

									byte[] buffer;
									byte[] KeyOptions = new byte[0];
									keysRead = 0;
									int successfulReads = 0;
									int keysFound = 0;

									// Pages through the options; a batch shorter than MAXKEYLIST,
									// or zero or negative, ends the loop.
									do
									{
										buffer = new byte[MAXKEYLIST * 256];
										// keysFound is the offset, so each call continues after
										// the keys already collected.
										keysRead = TListKeyOptions(LabelFilePtr,keysFound,buffer,0);

										if (keysRead > 0)
										{
											// Each entry is width+1 bytes, e.g. width 10 and 3
											// keys keep 33 bytes, appended to KeyOptions at offset
											// successfulReads.
											Array.Resize<byte>(ref buffer, (field.SearchField1OptionWidth + 1)*keysRead);
											Array.Resize<byte>(ref KeyOptions, KeyOptions.Length + buffer.Length);
											Array.Copy(buffer,0,KeyOptions,successfulReads,buffer.Length);
											successfulReads += buffer.Length;
											keysFound += keysRead;
										}

									}while(keysRead == MAXKEYLIST);

									field.Key1Options = new string[keysFound];
									int kp=0;

									for(int k=0;k < keysFound;k++)
									{
										// Reads width characters then skips one separator byte; an
										// empty trim array trims whitespace, then NUL padding is
										// trimmed.
										String keyOption = Encoding.ASCII.GetString(KeyOptions,kp,field.SearchField1OptionWidth).TrimEnd(new char[] {});
										field.Key1Options[k] =  keyOption.TrimEnd(new char[] {'\0'});
										kp+= field.SearchField1OptionWidth+1;
									}
								}

								break;

							case FID_DBASEKEY2:
								// Names for keys 2 and 3 are kept only when the key count covers
								// them; no options are listed for them.
								if (field.NumberOfKeys>1)
								{
									field.SearchFieldName2 = Encoding.ASCII.GetString(pval,0,cbData);
								}
								break;

							case FID_DBASEKEY3:
								if (field.NumberOfKeys>2)
								{
									field.SearchFieldName3 = Encoding.ASCII.GetString(pval,0,cbData);
								}
								break;

							case FID_NAME:
								field.FieldName = Encoding.ASCII.GetString(pval,0,cbData);
								break;

							case FID_COMMENT:
								field.Comment = Encoding.ASCII.GetString(pval,0,cbData);
								break;

							case FID_VALUELIST:
								field.WhenPrintedOption = (Encoding.ASCII.GetString(pval,0,cbData));
								// The value list is NUL-separated text, e.g. "Yes\0No" splits into
								// two options.
								field.WhenPrintedValueOptions = field.WhenPrintedOption.Split(new char[]{'\0'});
								break;
						}
					}
					while (i != cb);
				
					fieldList.Add(field);
				}

			}
			catch(Exception e)
			{
				throw e;
			}

			// make fields immutable and sort by prompt location
			m_fields = new FieldInfo[m_fieldCount];
			// Sort calls FieldInfo.CompareTo; the sort is not stable, so fields with equal prompt
			// order can come out in any order.
			fieldList.Sort();

			int inx=0;

			foreach (FieldInfo fld in fieldList)
			{
				m_fields[inx++] = fld;
			}
		}


	}

	/// <summary>
	/// Strings start empty and Key1Options and WhenPrintedValueOptions start as one-element arrays
	/// holding null, which is what they stay when the file has no data for them.
	/// </summary>
	public class FieldInfo : IComparable
	{


		private string m_promptLine1;
		private string m_promptLine2;
		private string m_promptLine3;
		private string m_searchFieldName1;
		private string m_searchFieldName2;
		private string m_searchFieldName3;
		private string m_fieldName;
		private string m_source;
		private string m_type;
		private short m_maxFieldLength;
		private short m_promptOrder;
		private bool m_disabled;
		private string m_comment;
		private byte m_numKeys;
		private int m_subFileNumber;
		private int m_searchField1OptionWidth;
		private int m_searchField2OptionWidth;
		private int m_searchField3OptionWidth;
		private string[] m_key1Options;
		private string m_whenPrintedOption;
		private string[] m_whenPrintedValueOptions;

		private short m_dataType;

		#region IComparable Members

		/// <summary>
		/// Compares PromptOrder only; any other object, null included, throws ArgumentException.
		/// </summary>
		public int CompareTo(object obj)
		{
			if (obj is FieldInfo)
			{
			FieldInfo temp = (FieldInfo) obj;
			return this.m_promptOrder.CompareTo(temp.m_promptOrder);
			}
			throw new ArgumentException("object is not a FieldInfo");
		}
        #endregion

        public string PromptLine1
		{
			get 
			{

				return m_promptLine1;

			}
			set 
			{

				m_promptLine1 = value;

				
			}
		}

		public string PromptLine2
		{
			get 
			{

				return m_promptLine2;


			}
			set 
			{

				m_promptLine2= value;

				
			}
		}

		public string PromptLine3
		{
			get 
			{

				return m_promptLine3;

			}
			set 
			{

				m_promptLine3 = value;

			}
		}

		public string SearchFieldName1
		{
			get 
			{

				return m_searchFieldName1;

			}
			set 
			{

				m_searchFieldName1 = value;


			}
		}
		public string SearchFieldName2
		{
			get 
			{

				return m_searchFieldName2;

			}
			set 
			{

				m_searchFieldName2 = value;


			}
		}
		public string SearchFieldName3
		{
			get 
			{

				return m_searchFieldName3;

			}
			set 
			{

				m_searchFieldName3 = value;

			}
		}
		public string FieldName
		{
			get 
			{

				return m_fieldName;

			}
			set 
			{

				m_fieldName = value;


			}
		}
		public string Source
		{
			get 
			{

				return m_source;


			}
			set 
			{

				m_source = value;

			}
		}
		public string Type
		{
			get 
			{

				return m_type;


			}
			set 
			{

				m_type = value;


			}
		}
		public short MaxFieldLength
		{
			get 
			{

				return m_maxFieldLength;


			}
			set 
			{

				m_maxFieldLength = value;


			}
		}
		public short PromptOrder
		{
			get 
			{

				return m_promptOrder;


			}
			set 
			{

				m_promptOrder = value;


			}
		}
		public bool Disabled
		{
			get 
			{

				return m_disabled;


			}
			set 
			{

				m_disabled = value;

				
			}
		}
		public string Comment
		{
			get 
			{

				return m_comment;

			}
			set 
			{

				m_comment = value;


			}
		}
		public byte NumberOfKeys
		{
			get 
			{

				return m_numKeys;

			}
			set 
			{

				m_numKeys = value;


			}
		}
		/// <summary>
		/// Equals the field's 1-based block position in the file.
		/// </summary>
		public int SubFileNumber
		{
			get 
			{

				return m_subFileNumber;


			}
			set 
			{

				m_subFileNumber = value;


			}
		}

		public int SearchField1OptionWidth
		{
			get 
			{

				return m_searchField1OptionWidth;


			}
			set 
			{

				m_searchField1OptionWidth = value;


			}
		}
		public int SearchField2OptionWidth
		{
			get 
			{

				return m_searchField2OptionWidth;


			}
			set 
			{

				m_searchField2OptionWidth = value;


			}
		}
		public int SearchField3OptionWidth
		{
			get 
			{

				return m_searchField3OptionWidth;


			}
			set 
			{

				m_searchField3OptionWidth = value;


			}
		}

		public string[] Key1Options
		{
			get 
			{

				return m_key1Options;


			}
			set 
			{

				m_key1Options = value;


			}
		}

		public string WhenPrintedOption
		{
			get 
			{

				return m_whenPrintedOption;


			}
			set 
			{

				m_whenPrintedOption = value;


			}
		}

		public string[] WhenPrintedValueOptions
		{
			get 
			{

				return m_whenPrintedValueOptions;


			}
			set 
			{

				m_whenPrintedValueOptions = value;


			}
		}
		public short DataType
		{
			get 
			{

				return m_dataType;


			}
			set 
			{

				m_dataType = value;


			}

		}
				
		public FieldInfo()
		{
			m_promptLine1 = "";
			m_promptLine2 = "";
			m_promptLine3 = "";
			m_searchFieldName1 = "";
			m_searchFieldName2 = "";
			m_searchFieldName3 = "";
			m_fieldName = "";
			m_source = "";
			m_type = "";
			m_maxFieldLength = 0;
			m_promptOrder = 0;
			m_disabled = false;
			m_comment = "";
			m_numKeys = 0;
			m_subFileNumber = 0;
			m_searchField1OptionWidth = 0;
			m_searchField2OptionWidth =0;
			m_searchField3OptionWidth = 0;
			m_key1Options = new string[1];
			m_whenPrintedOption = "";
			m_whenPrintedValueOptions = new string[1];
			m_dataType = 0;
		}
	}
}
