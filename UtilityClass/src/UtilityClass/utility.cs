/*
 * Builds preview thumbnails for label format (.fmt) files through native libraries, and holds
 * helpers for culture, registry lookups and format file lists. prepareFormatImage first puts the
 * folder that the registry lists for easy.exe on the process Path, then rebuilds an image for each
 * .fmt whose image is missing or older than the file. createFMTPreviewImage reads a file natively
 * and turns the returned bitmap handle into a Bitmap. It then scales that bitmap with
 * calculatePreviewSize and saves it as JPEG or GIF. Both native handles are released in its
 * finally block.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web;
using System.IO;
using System.Globalization;
using System.Threading;
using System.Runtime.InteropServices;
using System.Drawing;
using System.Drawing.Imaging;
using Microsoft.Win32;


namespace UtilityClass
{
    /// <summary>
    /// Fields are laid out in declaration order for native calls, and the two strings are
    /// marshalled inline as fixed buffers of 32 and 64 characters.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Auto)]
    public struct PrinterInfo
    {
        public byte prdriver;
        public byte prtr;
        public byte parallel;
        public byte prvend;
        public UInt16 ipport;
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 32)]
        public string PrinterName;
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 64)]
        public string PrinterDesc;
    }

    public class Utility
    {
        #region IMPORT_DLL  

        /// <summary>
        /// The handle returned by lbread is zero on failure and is released with lbfree. lbread
        /// takes the zero-terminated bytes built by ConvertToByteArray.
        /// </summary>
        [DllImport("LabelMan.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern IntPtr lbread([MarshalAs(UnmanagedType.LPArray)]byte[] FileName, int all);
        [DllImport("LabelMan.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern void lbfree(IntPtr fp);
        /// <summary>
        /// MakeLabelPreview returns a GDI bitmap handle, which the caller owns and frees with
        /// DeleteObject.
        /// </summary>
        [DllImport("tsilbprv.dll", CallingConvention = CallingConvention.Cdecl)]
        public static extern IntPtr MakeLabelPreview(IntPtr fp, bool iTest);
        [DllImport("gdi32.dll")]
        public static extern int DeleteObject(IntPtr hObject);

        #endregion  

        public static void prepareFormatImage(string ImageType, string FMTResourcePath, string FMTImagePath, Size previewConfigSize)
        {
            // The native DLLs are resolved from Path at their first call, so the Path is set
            // before any image is made.
            setDllImportPath();
            string[] fmtFilePaths;
            try
            {
                fmtFilePaths = Directory.GetFiles(FMTResourcePath, "*.fmt");
            }
            catch (Exception e)
            {
                throw e;
            }

            string imageName;
            try
            {
                foreach (string fmtFilePath in fmtFilePaths)
                {
                    // The extension is swapped after lowercasing, so "Box.FMT" with ImageType
                    // "JPEG" becomes "box.JPEG". FMTImagePath is joined by plain concatenation, so
                    // it must end with a separator.
                    imageName = Path.GetFileName(fmtFilePath).ToLower().Replace(".fmt", "." + ImageType);
                     
                    // An image is rebuilt when it is missing or when the .fmt file was written
                    // after it.
                    if (File.Exists(FMTImagePath + imageName) == false)
                        createFMTPreviewImage(fmtFilePath, imageName, ImageType,FMTImagePath,previewConfigSize);
                    else    
                        if (File.GetLastWriteTime(fmtFilePath) > File.GetLastWriteTime(FMTImagePath + imageName))
                            createFMTPreviewImage(fmtFilePath, imageName, ImageType, FMTImagePath, previewConfigSize);
                }
            }
            catch (Exception e)
            {
                throw e;
            }
        }
        
        public static void createFMTPreviewImage(String fileName, String ImageName, string ImageType, string FMTIMagePath
                                                    ,Size previewConfigSize)
        {
            
            // GDI+ gets the path as it is, so Windows separators are turned into this system's.
            FMTIMagePath = FMTIMagePath.Replace('\\', Path.DirectorySeparatorChar);
            Size previewSize = new Size();
            // This blank 160x240 bitmap is what gets saved if the native read fails before a
            // preview exists.
            Bitmap bmp=new Bitmap(160,240);
            IntPtr fp = IntPtr.Zero;
            IntPtr hbitmapTest = IntPtr.Zero;
            try
            {
                fp = lbread(ConvertToByteArray(fileName),1);
                if (fp == IntPtr.Zero)
                {
                    // A zero handle jumps to the catch, which saves the blank bitmap under the
                    // image name.
                    throw new Exception();
                }

                hbitmapTest = MakeLabelPreview(fp, true);
                // The blank is disposed only after bmp points to the native preview, so the catch
                // and finally blocks always hold a live bitmap.
                Bitmap blank = bmp;
                bmp = Image.FromHbitmap(hbitmapTest);
                blank.Dispose();

                calculatePreviewSize(ref previewSize, (uint)bmp.Width, (uint)bmp.Height,previewConfigSize);

                // The thumbnail is scaled to the size worked out just above, which keeps the
                // label's aspect ratio.
                Bitmap smallImage = (Bitmap)bmp.GetThumbnailImage(previewSize.Width, previewSize.Height, null, IntPtr.Zero);
                 
                // Only the exact string "JPEG" gives JPEG output, and any other ImageType is
                // written as GIF.
                if (ImageType == "JPEG")
                {
                    smallImage.Save(FMTIMagePath + ImageName, System.Drawing.Imaging.ImageFormat.Jpeg);
                }
                else
                {
                    smallImage.Save(FMTIMagePath + ImageName, System.Drawing.Imaging.ImageFormat.Gif);
                }
                smallImage.Dispose();
   
            }
            catch (Exception)
            {
                // The catch saves whatever bmp holds at that point: the blank image if reading
                // failed, or the full-size preview if scaling or saving the thumbnail failed.
                if (ImageType == "JPEG")
                {
                    bmp.Save(FMTIMagePath + ImageName, System.Drawing.Imaging.ImageFormat.Jpeg);
                }
                else
                {
                    bmp.Save(FMTIMagePath + ImageName, System.Drawing.Imaging.ImageFormat.Gif);
                }
            }
            finally
            {
                // Cleanup runs on success and on failure, and each native handle is freed only if
                // it was obtained.
                bmp.Dispose();
                if (hbitmapTest != IntPtr.Zero)
                    DeleteObject(hbitmapTest);
                if (fp != IntPtr.Zero)
                    lbfree(fp);
            }
        }


        /// <summary>
        /// The result fills 75% of the configured height, unless that makes it wider than 90% of
        /// the configured width. For a config of 400x300 the limits are 360x225, and a bitmap of
        /// 800x400 gives 450x225 at first, which is then cut to 360x180. A bitmap dimension of zero
        /// makes the division throw.
        /// </summary>
        public static void calculatePreviewSize(ref Size previewSize, uint bmpWidth, uint bmpHeight, Size previewConfigSize)
        {
            int configWidth = previewConfigSize.Width, configHeight = previewConfigSize.Height;

            configWidth = configWidth * 9 / 10;
            configHeight = configHeight * 3 / 4;
                        
            previewSize.Height = configHeight;
            previewSize.Width = (int)(previewSize.Height * bmpWidth / bmpHeight);

             if (previewSize.Width > configWidth)
            {
                previewSize.Width = configWidth;
                previewSize.Height = (int)(configWidth * bmpHeight / bmpWidth);
            }

        }


        // Clean All preview JPEG and GIF files

        public static void cleanFormatImageFolder(string FMTImagePath)
        {
            try
            {
                // Only files matching the JPEG and GIF extensions that createFMTPreviewImage
                // writes are removed, and other files in the folder stay.
                string[] fileNames = Directory.GetFiles(FMTImagePath, "*.JPEG");
                foreach (string fileName in fileNames)
                {
                    File.Delete(fileName);
                }
                fileNames = Directory.GetFiles(FMTImagePath, "*.Gif");
                foreach (string fileName in fileNames)
                {
                    File.Delete(fileName);
                }
            }
            catch (Exception e)
            {
                throw e;
            }
        }


        public static void setupCulture(string language)
        {
            // A null language falls back to en-US, while "Auto" leaves the thread's cultures as
            // they are.
            string lang = language ?? "en-US";
            if (lang == "Auto")
                return;
            // CreateSpecificCulture is used for formatting so that a neutral name such as "fr"
            // still yields a specific culture. The UI culture takes the name as given.
            Thread.CurrentThread.CurrentCulture =
                System.Globalization.CultureInfo.CreateSpecificCulture(lang);
            Thread.CurrentThread.CurrentUICulture = new
                System.Globalization.CultureInfo(lang);
        }

        public static bool isEasyLabelInstalled()
        {
            RunningOSVersion OSInfo = new RunningOSVersion();

            string setting;
            // On a 64-bit OS the 32-bit registry view under Wow6432Node is read.
            if (OSInfo.OSIs64Bit)
            {
                setting = (string)Registry.GetValue("HKEY_LOCAL_MACHINE\\Software\\Wow6432Node\\Microsoft\\Windows\\CurrentVersion\\App Paths\\easy.exe", "Path", "");
            }
            else
            {
                setting = (string)Registry.GetValue("HKEY_LOCAL_MACHINE\\Software\\Microsoft\\Windows\\CurrentVersion\\App Paths\\easy.exe", "Path", "");
            }
            
            // Registry.GetValue gives null when the key is missing and the "" default when the
            // value is missing, so both cases count as not installed.
            if (setting == null || setting == "")
                return false;
            else

                return true;

        }


        public static void setDllImportPath()
        {
            
            string path = Environment.GetEnvironmentVariable("Path");
            string dllPath = "";
            RunningOSVersion OSInfo = new RunningOSVersion();
                         
            if (OSInfo.OSIs64Bit)
            {
                dllPath = (string)Registry.GetValue("HKEY_LOCAL_MACHINE\\Software\\Wow6432Node\\Microsoft\\Windows\\CurrentVersion\\App Paths\\easy.exe", "Path", "");
            }
            else
            {
                dllPath = (string)Registry.GetValue("HKEY_LOCAL_MACHINE\\Software\\Microsoft\\Windows\\CurrentVersion\\App Paths\\easy.exe", "Path", "");
            }
           
            // The folder is put first in Path so its DLLs are found before others. Nothing changes
            // when the key is missing, when the folder is already present, or when the value is
            // missing, because the "" default is contained in any Path.
            if (dllPath == null || path.Contains(dllPath))
                return;
            else
                Environment.SetEnvironmentVariable("Path", dllPath + ";" + path);
        }

        /// <summary>
        /// A null string maps to null rather than to an empty buffer.
        /// </summary>
        public static byte[] ConvertToByteArray(string stringValue)
        {
            if (stringValue == null)
            {
                return null;
            }
            // The native side takes the system's code page, ended by a zero byte.
            return System.Text.Encoding.Default.GetBytes(stringValue + "\0");
        }

        /// <summary>
        /// The return value is -1 when a listed folder does not exist, and the array is then
        /// emptied. It is 0 for blank input, when no files are found, or on any exception. It is 1
        /// when files were found, and the array is then trimmed to their count.
        /// </summary>
        public static short getFormatFilesFromDirectories(string folderNames, ref string [] allFormatFiles)
        {
            
            string[] eachFolder;
            string[] filesList;
            int j=0,k=0;
            if (folderNames.Trim().Equals(""))
            {
                Array.Resize<string>(ref allFormatFiles, 0); 
                return 0;
            }
            try
            {
                // Blank entries such as the middle one in "C:\a; ;C:\b" are skipped, but folder
                // names are checked without trimming.
                eachFolder = folderNames.Split(';');
                for (j = 0; j < eachFolder.Length; j++)
                {
                    if (!String.IsNullOrEmpty(eachFolder[j].Trim()))
                    {
                        if (Directory.Exists(eachFolder[j]))
                        {
                            filesList = Directory.GetFiles(eachFolder[j], "*.fmt");
                            // allFormatFiles must already be large enough for every file found. An
                            // overflow throws inside the try, which returns 0 without resizing the
                            // array.
                            filesList.CopyTo(allFormatFiles, k);
                            k += filesList.Length;
                        }
                        else
                        {
                            Array.Resize<string>(ref allFormatFiles, 0);
                            return -1;
                        }
                    }
                }
                Array.Resize<string>(ref allFormatFiles, k);
                if (k == 0)
                    return 0;
            }
            catch (Exception)
            {
                return 0;
            }

            return 1;
        }

    }
}
