/*
 * Serves a label preview image over HTTP. The label handle comes either from reading a named
 * format file, accepted only if it is listed in the session's format folders, or from an "fp"
 * query value, accepted only if it equals the handle in the session's LabelInfo. The native
 * library renders the label to a GDI bitmap, which is copied into a managed Bitmap. If no handle
 * is obtained, an error image is sent instead, at full size or scaled to the Width and Heigth
 * query values.
 */
using System;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Drawing.Imaging;
using UtilityClass;
using LabelInformation;

public partial class Preview : System.Web.UI.Page
{
    /// <summary>
    /// Native label handle; IntPtr.Zero means no usable label and selects the error image.
    /// </summary>
    IntPtr LabelFilePtr;

    [DllImport("LabelMan.dll", CallingConvention = CallingConvention.Cdecl)]
    public static extern IntPtr lbread(byte[] FileName, int all);
    [DllImport("LabelMan.dll", CallingConvention = CallingConvention.Cdecl)]
    public static extern void lbfree(IntPtr fp);
    [DllImport("FormatLib.dll", CallingConvention = CallingConvention.Cdecl)]
    public static extern IntPtr readformat(byte[] FileName);
    [DllImport("tsilbprv.dll", CallingConvention = CallingConvention.Cdecl)]
    public static extern IntPtr MakeLabelPreview(IntPtr fp,bool iTest);
    [DllImport("tsilbprv.dll", CallingConvention = CallingConvention.Cdecl)]
    public static extern void SetFieldValue(IntPtr fp, byte[] FieldName, byte[] FieldValue);


    protected void Page_Load(object sender, EventArgs e)
    {
    	bool            iTest = true;
        Bitmap          bmp;
        string          FormatName;
        String          fpParameter;
        byte[]          FileName;
        bool            IsError = false;
        // Passed by ref so the utility can fill the list of format names that FormatName is
        // checked against.
        string[]        formats = new string[1000];
        IntPtr          hbitmap;

        if (!this.IsPostBack)
        {
            Utility.setDllImportPath();
        }
        fpParameter = Request.QueryString["fp"];
        if (fpParameter == null)
        {
            FormatName = Request.QueryString["FormatName"];
            if (FormatName == null)
            {
                return;
            }
            FileName = Utility.ConvertToByteArray(FormatName);
            // Only a format of the session's format folders is read.
            Utility.getFormatFilesFromDirectories((string)Session["allFolders"] ?? "", ref formats);
            // If the name is not listed, LabelFilePtr keeps its default of IntPtr.Zero and the
            // error image is sent.
            if (Array.IndexOf(formats, FormatName) >= 0)
                LabelFilePtr = lbread(FileName,1);
        }
        else
        {
            // A non-numeric "fp" value makes Convert.ToInt64 throw a FormatException before the
            // session check runs.
            LabelFilePtr = (IntPtr)Convert.ToInt64(fpParameter);
            // Only the handle of the label that this session's print page holds is used.
            LabelInfo label = Session["LabelInfo"] as LabelInfo;
            if (label == null || label.LabelFilePtr != LabelFilePtr)
                LabelFilePtr = IntPtr.Zero;
        }

        if (LabelFilePtr != IntPtr.Zero)
        {
            if (Request.QueryString["Test"] == "True")
            {
                iTest = true;
            }
            else
            {
                iTest = false;
            }
            hbitmap = MakeLabelPreview(LabelFilePtr,iTest);
            // FromHbitmap copies the pixels into a managed bitmap, so the GDI handle can be
            // deleted straight after.
            bmp = System.Drawing.Bitmap.FromHbitmap(hbitmap);
            Utility.DeleteObject(hbitmap);
            // A label read from a format file is owned by this request and is freed here. A handle
            // from "fp" belongs to the session's LabelInfo and is left open.
            if (fpParameter == null)
            {
                lbfree(LabelFilePtr);
            }
        }
        else
        {
            bmp = new System.Drawing.Bitmap((Request.PhysicalApplicationPath + "\\Image\\errorPreview.JPG").Replace('\\', System.IO.Path.DirectorySeparatorChar));
            IsError = true;
        }
        Size PreviewSize = default(Size);
        Size maxSize     = default(Size);
            
        String maxWidth     = Request.QueryString["Width"];
        // The height is read from the query key "Heigth" both here and at the conversion below.
        String maxHeight    = Request.QueryString["Heigth"];

        if (maxWidth == null)
        {
            maxSize.Width = 0;
        }
        else
        {
            maxSize.Width   = Convert.ToInt32(maxWidth);
        }
        if (maxHeight == null)
        {
            maxSize.Height = 0;
        }
        else
        {
            maxSize.Height  = Convert.ToInt32(Request.QueryString["Heigth"]);
        }
        // If either size is missing or zero, the image is sent unscaled as GIF, and this includes
        // the error image.
        if((maxSize.Width == 0) || (maxSize.Height == 0))
        {
            bmp.Save(Response.OutputStream, ImageFormat.Gif);
            Response.ContentType = "image/gif";
            bmp.Dispose();
            return;
        }

        // Fills PreviewSize from the bitmap's width and height and the requested maximum.
        Utility.calculatePreviewSize(ref PreviewSize,(uint)bmp.Width,(uint)bmp.Height,maxSize);
		
        Bitmap thumbnail = (Bitmap)bmp.GetThumbnailImage(PreviewSize.Width, PreviewSize.Height, null, IntPtr.Zero);
        Response.ContentType = "image/gif";
        if(!IsError)
        {
            thumbnail.Save(Response.OutputStream, ImageFormat.Gif);
        }
        else
        {
            // The error image is sent as JPEG, so the GIF content type set above is replaced.
            thumbnail.Save(Response.OutputStream, ImageFormat.Jpeg);
            Response.ContentType = "image/jpeg";
        }
        thumbnail.Dispose();
        bmp.Dispose();
    }
}
