using System;
using System.Drawing;
using System.IO;
using System.Linq;
using UtilityClass;
using Xunit;

public class UtilityTests : IClassFixture<LabelProgram>
{
    readonly LabelProgram program;

    public UtilityTests(LabelProgram program) { this.program = program; }

    [Fact]
    public void ListsTheFormatsOfEveryFolderAndNoneWhenOneIsMissing()
    {
        string other = program.NewFolder();
        File.WriteAllText(Path.Combine(other, "extra.fmt"), "x");
        File.WriteAllText(Path.Combine(other, "notes.txt"), "x");
        // The array is passed by ref and replaced by the call, so its 1000 slots are not what the
        // assertions see.
        var files = new string[1000];

        // Folders are split on ';' and only .fmt files are gathered, so notes.txt is left out, and
        // success returns 1.
        Assert.Equal(1, Utility.getFormatFilesFromDirectories(LabelProgram.Samples + ";" + other, ref files));
        Assert.Equal(new[] { "asset.fmt", "extra.fmt", "parts.fmt", "price.fmt", "ship.fmt" }, files.Select(Path.GetFileName).OrderBy(n => n));

        files = new string[1000];
        // One missing folder makes the whole call return -1 with an empty array, even though the
        // samples folder exists.
        Assert.Equal(-1, Utility.getFormatFilesFromDirectories(LabelProgram.Samples + ";" + other + "/missing", ref files));
        Assert.Empty(files);
    }

    [Fact]
    public void ReadsTheProcessorAndFindsA64BitSystemFromWindows7On()
    {
        // The stand-in of the Windows API reports Windows 7 on an x64 processor.
        Assert.Equal(9, new RunningOSVersion().ProcessorArch);
        Assert.True(new RunningOSVersion().OSIs64Bit);
    }

    [Fact]
    public void WritesThumbnailsWithinThePreviewSizeAndRebuildsOnlyNewerFormats()
    {
        // The image folder keeps a trailing slash because the expected image paths below are built
        // by plain concatenation.
        string formats = program.NewFolder(), images = program.NewFolder() + "/";
        File.Copy(Path.Combine(LabelProgram.Samples, "ship.fmt"), Path.Combine(formats, "Ship.fmt"));
        File.Copy(Path.Combine(LabelProgram.Samples, "price.fmt"), Path.Combine(formats, "price.fmt"));
        var size = new Size(200, 150);

        // The format string becomes the image file extension as given, so JPEG and Gif images of
        // both formats sit side by side.
        Utility.prepareFormatImage("JPEG", formats, images, size);
        Utility.prepareFormatImage("Gif", formats, images, size);

        using (var jpeg = Image.FromFile(images + "ship.JPEG"))
        using (var gif = Image.FromFile(images + "price.Gif"))
        {
            // Both sides stay within the 200 by 150 preview size.
            Assert.Equal(new Size(179, 112), jpeg.Size);
            Assert.Equal(System.Drawing.Imaging.ImageFormat.Jpeg, jpeg.RawFormat);
            Assert.Equal(System.Drawing.Imaging.ImageFormat.Gif, gif.RawFormat);
        }

        DateTime old = DateTime.Now.AddHours(-1);
        // ship.Gif is made older than the freshly copied Ship.fmt, so it must be rebuilt, while
        // price.fmt is made older than price.Gif, so that image must keep its time.
        File.SetLastWriteTime(images + "ship.Gif", old);
        File.SetLastWriteTime(images + "price.Gif", old);
        File.SetLastWriteTime(Path.Combine(formats, "price.fmt"), old.AddHours(-1));
        Utility.prepareFormatImage("Gif", formats, images, size);

        Assert.True(File.GetLastWriteTime(images + "ship.Gif") > old);
        Assert.Equal(old, File.GetLastWriteTime(images + "price.Gif"));
    }
}
