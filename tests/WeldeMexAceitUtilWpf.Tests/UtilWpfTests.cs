using System.Collections.Specialized;
using System.ComponentModel;
using System.IO;
using System.Xml;
using WeldeMex.Aceit.Util.Wpf;
using Xunit;

public class UtilWpfTests
{
    public enum Shade { [Description("Dark red")] DarkRed, Plain }

    [Fact]
    public void EnumDescriptionsConvertBothWays()
    {
        var converter = new EnumDescriptionTypeConverter(typeof(Shade));
        Assert.Equal("Dark red", converter.ConvertTo(Shade.DarkRed, typeof(string)));
        Assert.Equal(Shade.DarkRed, converter.ConvertFrom("Dark red"));
        Assert.Equal("Plain", EnumDescriptionTypeConverter.GetDescription(Shade.Plain));
        Assert.Equal(Shade.Plain, EnumDescriptionTypeConverter.ParseDescription("no such", Shade.Plain));
    }

    [Fact]
    public void AttributesRoundTripThroughXmlAndDefaultsAreDropped()
    {
        var attributes = new AttributesDictionary();
        attributes.Override("Width", 12, 0);
        attributes.Override("Visible", true, true);
        var text = new StringWriter();
        using (var writer = XmlWriter.Create(text, new XmlWriterSettings { OmitXmlDeclaration = true }))
        {
            writer.WriteStartElement("Column");
            AttributesDictionary.ToXml(writer, attributes);
            writer.WriteEndElement();
        }
        var doc = new XmlDocument();
        doc.LoadXml(text.ToString());
        var read = AttributesDictionary.FromXml(doc.DocumentElement);
        Assert.Equal("12", read["width"]);
        Assert.False(read.ContainsKey("Visible"));
    }

    [Fact]
    public void AddRangeRaisesOneResetWhenBulkActionsAreSupported()
    {
        var list = new ObservableCollection<string> { SupportsBulkCollectionActions = true };
        int raised = 0;
        list.CollectionChanged += (s, e) => raised++;
        list.AddRange("a", "b", "c");
        Assert.Equal(new[] { "a", "b", "c" }, list);
        Assert.Equal(1, raised);
    }

    [Fact]
    public void RemoveRangeReportsAndDisposesOnlyWhatLeftTheList()
    {
        MemoryStream twice = new MemoryStream(), absent = new MemoryStream();
        var list = new ObservableCollection<MemoryStream>(twice, twice, new MemoryStream()) { SupportsBulkCollectionActions = true, DisposesItems = true };
        NotifyCollectionChangedEventArgs removed = null;
        list.CollectionChanged += (s, e) => removed = e;
        list.RemoveRange(new[] { twice, absent });
        Assert.Equal(new[] { twice }, removed.OldItems);
        Assert.True(twice.CanRead && absent.CanRead);
    }
}
