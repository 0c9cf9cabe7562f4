/*
 * Checks that LabelInfo parses a format file's header and fields from the sample formats, rejects
 * a missing or empty file, and spools a print job into the folder that the shared LabelProgram
 * fixture points the library at. The class has one fixture instance, and tests that write files
 * each take a fresh subfolder of it.
 */
using System;
using System.IO;
using System.Linq;
using LabelInformation;
using Xunit;

public class LabelInfoTests : IClassFixture<LabelProgram>
{
    readonly LabelProgram program;

    public LabelInfoTests(LabelProgram program) { this.program = program; }

    [Fact]
    public void ReadsTheHeaderAndTheFieldsInPromptOrder()
    {
        var label = new LabelInfo(Path.Combine(LabelProgram.Samples, "ship.fmt"));

        Assert.Equal("Shipping label", label.Description);
        Assert.Equal("Dock 1", label.DefaultPrinter);
        Assert.Equal("T", label.PrtFamilyCode);
        Assert.Equal("4", label.PrtModel);
        // A header without a vendor code leaves this property null.
        Assert.Null(label.PrtVenderCode);
        // Fields come back in prompt order, not sorted by name, and Source gives each field's
        // one-letter code.
        Assert.Equal(new[] { "Customer", "Quantity", "Carrier", "Logo" }, label.Fields.Select(f => f.FieldName));
        Assert.Equal(new[] { "W", "N", "W", "S" }, label.Fields.Select(f => f.Source));
        Assert.Equal(30, label.Fields[0].MaxFieldLength);
        Assert.Equal("Customer name", label.Fields[0].PromptLine1);
        Assert.Equal(8, label.Fields[2].DataType);
        Assert.Equal(new[] { "Road", "Rail", "Air" }, label.Fields[2].WhenPrintedValueOptions);

        // A copy under a non-ASCII file name must open the same way.
        string named = Path.Combine(program.NewFolder(), "Łódź.fmt");
        File.Copy(Path.Combine(LabelProgram.Samples, "ship.fmt"), named);
        Assert.Equal("Shipping label", new LabelInfo(named).Description);
    }

    [Fact]
    public void OffersTheFirstKeysOfADatabaseField()
    {
        var label = new LabelInfo(Path.Combine(LabelProgram.Samples, "parts.fmt"));
        var part = label.Fields[0];

        Assert.Equal("A", label.PrtVenderCode);
        Assert.Equal("M", part.Source);
        // A database field reports its key count, uses the three prompt lines for the key names,
        // and offers the choices for the first key in Key1Options.
        Assert.Equal(3, part.NumberOfKeys);
        Assert.Equal(new[] { "Plant", "Line", "Part number" }, new[] { part.PromptLine1, part.PromptLine2, part.PromptLine3 });
        Assert.Equal(new[] { "North", "South", "Eastgate" }, part.Key1Options);
    }

    [Fact]
    public void RefusesAMissingAndAnEmptyFormat()
    {
        string empty = Path.Combine(program.NewFolder(), "empty.fmt");
        File.WriteAllBytes(empty, new byte[0]);

        // A missing path surfaces as FileNotFoundException, while an existing zero-byte file fails
        // with its own message.
        Assert.IsType<FileNotFoundException>(Record.Exception(() => new LabelInfo(Path.Combine(LabelProgram.Samples, "none.fmt"))));
        Assert.Equal("Format File is empty!", Record.Exception(() => new LabelInfo(empty)).Message);
    }

    [Fact]
    public void SpoolsAJobWithTheFieldValues()
    {
        var label = new LabelInfo(Path.Combine(LabelProgram.Samples, "ship.fmt"));
        label.setFieldValue("Customer", "Müller & Co");
        label.setFieldValue("Carrier", "Rail");

        int job = label.CreateJob("Morning run", "Dock 1", 2, 5, "ship.fmt", "ann");

        Assert.True(job > 0);
        // Each job is one tab-separated line ending in a newline: the five arguments in order, the
        // user name prefixed with NPS_, an empty column, then Name=Value for each field given a
        // value, so Quantity and Logo, never set, do not appear.
        Assert.Equal("Morning run\tDock 1\t2\t5\tship.fmt\tNPS_ann\t\tCustomer=Müller & Co\tCarrier=Rail\n", program.Spool);
        // A LabelInfo built without a format returns 0 instead of a job number.
        Assert.Equal(0, new LabelInfo().CreateJob("Morning run", "Dock 1", 2, 5, "ship.fmt", "ann"));
    }
}
