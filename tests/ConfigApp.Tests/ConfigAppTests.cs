/*
 * Checks the text form of configuration values and the per-layer node access, all against the
 * metadata file shipped beside the test assembly. Each test builds a fresh FrameworkFacade over
 * that metadata and a key store path unique to the test instance. Key picks a key's Metadata from
 * the first subsystem. RoundTrip parses a line such as "NAME = value" with an HtfText, writes the
 * value back in a given comment style, and flattens the result so it can be compared to one line.
 * NodeData tests write to a layer, then read the same value back both through the node and through
 * the facade.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using TELDEDOR.HostTools.ConfigApp;
using TELDEDOR.HostTools.ConfigApp.Controls;
using TELDEDOR.Hyd.ConfigurationTools;
using Xunit;

public class ConfigAppTests
{
    /// <summary>
    /// A new GUID folder per instance gives each test its own store file. xUnit makes a new
    /// instance for each test, so no test sees another's writes.
    /// </summary>
    private readonly string mStore = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"), "keys.store");

    private FrameworkFacade Facade()
    {
        return new FrameworkFacade(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, FrameworkFacade.MetadataFileName), mStore);
    }

    private static Metadata Key(FrameworkFacade facade, string name)
    {
        return facade.Subsystems[0].Keys.First(k => k.Name == name);
    }

    /// <summary>The text without its line breaks and continuations, one space between words.</summary>
    private static string Flat(string text)
    {
        // Backslash plus carriage return, the line-continuation mark, becomes a space first. All
        // whitespace runs then shrink to one space, so "{ 0x1,\\\r\n  0x2 }" reads "{ 0x1, 0x2 }".
        return Regex.Replace(text.Replace("\\\r", " "), @"\s+", " ").Trim();
    }

    private static string RoundTrip(HtfText htf, string text, HtfText.CommentStyles style)
    {
        KeyValuePair<string, object> value;
        // The input text is the assert message, so a failing case names itself. Deserialize yields
        // a pair; only its value is then handed back to Serialize.
        Assert.True(htf.Deserialize(text, out value), text);
        return Flat(htf.Serialize(value, style));
    }

    [Fact]
    public void ValuesTurnIntoTextAndBackForEachKind()
    {
        FrameworkFacade facade = Facade();
        var cases = new Dictionary<string, string>
        {
            { "MAX_CONNECTIONS = 5", "5" },
            { "CLASS_OF_DEVICE = 0x240404", "0x00240404" },
            { "TX_POWER_OFFSET = -4", "-4" },
            { "RADIO_MODE = HIGH_POWER", "HIGH_POWER" },
            { "DEVICE_NAME = \"Headset\"", "\"Headset\"" },
            { "BD_ADDR = 00:02:5B:00:EB:01", "00:02:5B:00:EB:01" },
            { "PAIRING_KEY = [ 01 02 0A ]", "[ 01 02 0A ]" },
            { "CHANNEL_MAP = { 0xFFFF, 0xFF }", "{ 0xFFFF, 0x00FF }" },
            { "CHANNEL_MAP = { }", "{ }" },
            { "SNIFF_PARAMS = { 0x10, 0x20, { 0x3, ON } }", "{ 0x0010, 0x0020, { 0x3, ON } }" },
            { "TX_POWER_TABLE = { { { 1, 2 }, { 3, 4, 1, 5, 6, 0 }, -10 } }", "{ { { 0x01, 0x02 }, { 0x03, 0x04, 0x01, 0x05, 0x06, 0x00 }, -10 } }" },
            { "3 = 0x20", "32" },
        };
        foreach (var c in cases)
        {
            // "3 = 0x20" names the key by its number rather than by name. The NodeData test reads
            // TX_POWER_OFFSET through the facade as key 3, and 0x20 comes back as the decimal
            // "32". Every other case takes the key name from the text before the first space.
            Metadata key = c.Key.StartsWith("3") ? Key(facade, "TX_POWER_OFFSET") : Key(facade, c.Key.Split(' ')[0]);
            // Hex values come back zero-padded to the element's width (0x240404 becomes
            // 0x00240404, 0xFF in a 16-bit array becomes 0x00FF), while signed values stay
            // decimal.
            Assert.Equal(c.Value, RoundTrip(new HtfText(key), c.Key, HtfText.CommentStyles.None));
        }
    }

    [Fact]
    public void CommentStylesAndTheEmptyValue()
    {
        FrameworkFacade facade = Facade();
        HtfText mode = new HtfText(Key(facade, "RADIO_MODE"));
        // ValueRange appends each enum name with its number, so index 2 means HIGH_POWER here and
        // in the window tests.
        Assert.Equal("NORMAL /* LOW_POWER(0) | NORMAL(1) | HIGH_POWER(2) */", RoundTrip(mode, "RADIO_MODE = NORMAL", HtfText.CommentStyles.ValueRange));
        HtfText sniff = new HtfText(Key(facade, "SNIFF_PARAMS"));
        Assert.Equal("{ /* SNIFF_PARAMS */ 0x0010, /* min_interval */ 0x0020, /* max_interval */ { /* timeout */ 0x3, /* attempts */ ON /* mode */ } }",
            RoundTrip(sniff, "SNIFF_PARAMS = { 0x10, 0x20, { 0x3, ON } }", HtfText.CommentStyles.FieldNames));
        // An Empty value serializes as underscores, one per digit of each element's width. Text
        // without them, like DEVICE_NAME's "\"\"", has no placeholder.
        Assert.Equal("{ 0x____, 0x____, { 0x_, _ } }", Flat(sniff.Serialize(sniff.Empty, HtfText.CommentStyles.None)));
        HtfText count = new HtfText(Key(facade, "MAX_CONNECTIONS"));
        Assert.Equal("_ /* 1..7 */", Flat(count.Serialize(count.Empty, HtfText.CommentStyles.ValueRange)));
        HtfText name = new HtfText(Key(facade, "DEVICE_NAME"));
        Assert.Equal("\"\"", Flat(name.Serialize(name.Empty, HtfText.CommentStyles.None)));
    }

    [Fact]
    public void TextThatDoesNotParseGivesFalseAndComments()
    {
        FrameworkFacade facade = Facade();
        HtfText count = new HtfText(Key(facade, "MAX_CONNECTIONS"));
        KeyValuePair<string, object> value;
        Assert.False(new HtfText(Key(facade, "RADIO_MODE")).Deserialize("RADIO_MODE = TURBO", out value));
        Assert.False(count.Deserialize("MAX_CONNECTIONS = x", out value));
        // A line naming another key fails. Its out value then holds an Exception rather than a
        // parsed value.
        Assert.False(count.Deserialize("OTHER_KEY = 1", out value));
        Assert.Equal("Failed to find PSID in metadata", ((Exception)value.Value).Message);
        Assert.True(count.Deserialize("MAX_CONNECTIONS = 4 # note", out value));
        Assert.Equal(4UL, value.Value);
        Assert.False(count.Deserialize("MAX_CONNECTIONS = 4 /* note", out value));
    }

    [Fact]
    public void NodeDataReadsAndWritesTheLayersThroughTheFacade()
    {
        FrameworkFacade facade = Facade();
        Subsystem bt = facade.Subsystems[0];
        NodeData offset = new NodeData(facade, bt, Key(facade, "TX_POWER_OFFSET"));
        KeyValuePair<string, object> value;
        Assert.True(offset.GetValues(LayerIndex.Default, new int[0], out value));
        Assert.Equal(-4L, value.Value);

        // An empty int array means the key has no indexes. The first two arguments are zero in
        // every call in these tests.
        Assert.True(offset.SetValue(0, 0, LayerIndex.Factory, new int[0], "-2"));
        Assert.Equal(LayerIndex.Factory, offset.InheritedLayerIndex(LayerIndex.Layer5));
        Assert.Equal(LayerIndex.Default, offset.InheritedLayerIndex(LayerIndex.Default));
        // 0x3 has two bits set, one for the default value and one for the Factory layer just
        // written.
        Assert.Equal(0x3, offset.PopulatedLayers.Data);
        Assert.True(offset.GetValues(LayerIndex.Factory, new int[0], out value));
        Assert.Equal(-2L, value.Value);
        // Layer 1 here is the Factory layer, read back through the facade by key number 3.
        Assert.Equal("TX_POWER_OFFSET = -2", facade.GetValue(bt, 3, new int[0], 1));

        Assert.False(offset.SetValue(0, 0, LayerIndex.Layer2, new int[0], "x"));
        // A refused value is reported through the static LastFrameworkError rather than by an
        // exception.
        Assert.Equal("TX_POWER_OFFSET: \"x\" is not a valid value", MetadataHelpers.LastFrameworkError);
        // Setting empty text removes the value from the layer. Lookups from higher layers then
        // fall back to the default.
        Assert.True(offset.SetValue(0, 0, LayerIndex.Factory, new int[0], ""));
        Assert.False(offset.IsLayerPopulated(LayerIndex.Factory));
        Assert.Equal(LayerIndex.Default, offset.InheritedLayerIndex(LayerIndex.Firmware));

        NodeData key = new NodeData(facade, bt, Key(facade, "PAIRING_KEY"));
        // PAIRING_KEY has no default or other value, so inheritance finds no layer and answers
        // Max.
        Assert.Equal(LayerIndex.Max, key.InheritedLayerIndex(LayerIndex.Firmware));

        NodeData button = new NodeData(facade, bt, Key(facade, "BUTTON_EVENT"));
        Assert.True(button.SetValue(0, 0, LayerIndex.Layer3, new[] { 1, 2 }, "0x12"));
        Assert.True(button.GetValues(LayerIndex.Layer3, new[] { 1, 2 }, out value));
        Assert.Equal(0x12UL, value.Value);
        // BUTTON_EVENT is indexed by two numbers. A value set at (1, 2) is not found at (0, 2).
        Assert.False(button.GetValues(LayerIndex.Layer3, new[] { 0, 2 }, out value));
    }
}
