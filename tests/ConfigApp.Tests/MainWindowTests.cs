/*
 * Drives the configuration program's main window the way a user would, then checks what reached
 * the key store. Start builds the window over a facade whose store file is unique to the test
 * instance. Restart tears the window down and opens it again over the same file, so a value read
 * after it must have been saved. Private controls are reached by field name through Field. Run
 * performs an action and answers each modal window it opens with the callback's result, giving
 * back the message texts shown. Stored and Preset open their own facade on the store file, so the
 * window is checked and prepared only through the saved data.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using DevComponents.AdvTree;
using TELDEDOR.HostTools.Common.EngineFrameworkClr;
using TELDEDOR.HostTools.ConfigApp;
using TELDEDOR.HostTools.ConfigApp.Controls;
using TELDEDOR.Hyd.ConfigurationTools;
using Xunit;
using static ModalAnswers;

/// <summary>The main window and the key editor, driven as a user drives them.</summary>
public class MainWindowTests : IDisposable
{
    /// <summary>
    /// Shared by every window and facade one test opens, so Restart and Stored see the same saved
    /// keys.
    /// </summary>
    private readonly string mStore = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"), "keys.store");
    private readonly string mMetadata = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, FrameworkFacade.MetadataFileName);
    private FrameworkFacade mFacade;
    private MainForm mWindow;

    private FrameworkFacade Facade()
    {
        return new FrameworkFacade(mMetadata, mStore);
    }

    /// <summary>Starts the program's main window over the test's key store.</summary>
    private void Start()
    {
        mFacade = Facade();
        mWindow = new MainForm(mFacade);
        mWindow.Show();
        // Lets the freshly shown window finish its pending layout and events before the test
        // touches it.
        Pump(100);
    }

    /// <summary>Closes the main window and starts the program again over the same key store.</summary>
    private void Restart()
    {
        // Disposes the current window and starts again, so any state held only in memory is lost
        // and only what was stored survives.
        Dispose();
        Start();
    }

    public void Dispose()
    {
        if (mWindow != null)
        {
            // The key editor is disposed on its own before the window.
            Field<KeyEditor>(mWindow, "mKeyEditor").Dispose();
            mWindow.Dispose();
        }
    }

    /// <summary>
    /// Keeps the message loop running for about the given time. The do-while pumps at least once,
    /// even for zero milliseconds.
    /// </summary>
    private static void Pump(int milliseconds)
    {
        DateTime end = DateTime.Now.AddMilliseconds(milliseconds);
        do
        {
            Application.DoEvents();
            System.Threading.Thread.Sleep(10);
        }
        while (DateTime.Now < end);
    }

    private KeyEditor Editor
    {
        get { return Field<KeyEditor>(mWindow, "mKeyEditor"); }
    }

    private IEnumerable<Node> KeyNodes
    {
        // The key rows are the children of the tree's first top-level node. Cell 1 of each row
        // holds the key name, which Choose matches on.
        get { return Field<AdvTree>(mWindow, "mKeyList").Nodes[0].Nodes.Cast<Node>(); }
    }

    /// <summary>Chooses the key in the list; the texts of the messages shown meanwhile, answered with answer.</summary>
    private List<string> Choose(string name, DialogResult answer = DialogResult.OK)
    {
        // Selecting a key can raise a discard question when an edit is unsaved. answer decides it,
        // and the returned list shows whether it was asked.
        return Run(() => Field<AdvTree>(mWindow, "mKeyList").SelectedNode = KeyNodes.First(n => n.Cells[1].Text == name), (f, t) => answer);
    }

    private void Layer(string name)
    {
        Field<ToolStripComboBox>(mWindow, "mLayerBox").SelectedItem = name;
    }

    private Button Button(string name)
    {
        return Field<Button>(Editor, name);
    }

    /// <summary>
    /// Yes is the default answer because delete buttons ask for confirmation. The returned messages
    /// must be empty wherever a click should succeed silently.
    /// </summary>
    private List<string> Click(string button, DialogResult answer = DialogResult.Yes)
    {
        return Run(() => Button(button).PerformClick(), (f, t) => answer);
    }

    /// <summary>Chooses the key, adds it to the layer and types the text as its value.</summary>
    private void AddValue(string name, string text)
    {
        Choose(name);
        Click("buttonAddKey");
        // A newly added key has one value editor, so the text goes into the first one.
        Type(ValueEditors[0], text);
    }

    /// <summary>Clicks Set; the lines of the error message that it shows.</summary>
    private List<string> SetErrors()
    {
        List<string> errors = new List<string>();
        Run(() => Button("buttonSet").PerformClick(), (f, t) =>
        {
            // The error window lists its reasons in text boxes. Every line of every text box is
            // collected so tests can look for one reason among several.
            errors.AddRange(All(f).OfType<TextBox>().SelectMany(b => b.Lines));
            return DialogResult.OK;
        });
        return errors;
    }

    private ToolStripMenuItem Menu(params string[] path)
    {
        ToolStripItemCollection items = mWindow.MainMenuStrip.Items;
        ToolStripMenuItem item = null;
        foreach (string text in path)
        {
            // Menu texts carry "&" access-key marks, which are removed before comparing. First
            // throws when a step of the path is missing, failing the test.
            item = items.OfType<ToolStripMenuItem>().First(i => i.Text.Replace("&", "") == text);
            items = item.DropDownItems;
        }
        return item;
    }

    private List<ValueEditorBase> ValueEditors
    {
        // Each control in the value panel is a ValueEditorBase, one per value or array element.
        get { return Field<FlowLayoutPanel>(Editor, "panelValueEditor").Controls.Cast<ValueEditorBase>().ToList(); }
    }

    private static void Type(ValueEditorBase editor, string text)
    {
        // Setting the control's text directly stands in for typing. Set then validates whatever
        // the text holds.
        editor.EditControl.Text = text;
    }

    private string Stored(string name, LayerIndex layer, params int[] indexes)
    {
        FrameworkFacade facade = Facade();
        string text = facade.GetValue(facade.Subsystems[0], facade.Subsystems[0].Keys.First(k => k.Name == name).Psid, indexes, (int)layer);
        // Gives an empty string when the layer holds no value, which the refusal tests depend on.
        // Multi-line values are joined, with a backslash continuation plus whitespace shrunk to
        // one space.
        return System.Text.RegularExpressions.Regex.Replace(text, @"(\\?\s)+", " ").Trim();
    }

    private void Preset(string name, LayerIndex layer, string value, params int[] indexes)
    {
        FrameworkFacade facade = Facade();
        Metadata key = facade.Subsystems[0].Keys.First(k => k.Name == name);
        // Written before Start so the window loads the value from the store like any earlier saved
        // value.
        Assert.True(new NodeData(facade, facade.Subsystems[0], key).SetValue(0, 0, layer, indexes, value));
    }

    [Fact]
    public void StartListsTheKeysAndShowsTheChosenOne()
    {
        Preset("MAX_CONNECTIONS", LayerIndex.Layer2, "5");
        Start();
        // The metadata file defines 11 keys.
        Assert.Equal(11, KeyNodes.Count());
        Choose("MAX_CONNECTIONS");
        // The label shows the key number in decimal and four-digit hex, then its title.
        Assert.Equal("1 (0x0001) : Maximum connections", Field<Label>(Editor, "labelValueName").Text);
        Assert.Equal("The most links the device keeps at once.", Field<RichTextBox>(Editor, "textBoxDescription").Text);
        // Layer2 is the layer the window shows at start. That is also why tests that never pick a
        // layer check Layer2 in the store.
        Assert.Equal("5", ValueEditors.Single().EditControl.Text);
    }

    [Fact]
    public void TypedValuesAreSetAndReadAfterARestartAndOutOfRangeValuesAreRefused()
    {
        Start();
        var typed = new[]
        {
            new[] { "CLASS_OF_DEVICE", "0x123456", "CLASS_OF_DEVICE = 0x00123456" },
            new[] { "TX_POWER_OFFSET", "-7", "TX_POWER_OFFSET = -7" },
            new[] { "DEVICE_NAME", "Speaker", "DEVICE_NAME = \"Speaker\"" },
            new[] { "PAIRING_KEY", "0A 0B", "PAIRING_KEY = [ 0A 0B ]" },
        };
        foreach (string[] key in typed)
        {
            AddValue(key[0], key[1]);
            // An empty message list means Set raised no error dialog.
            Assert.Empty(Click("buttonSet"));
        }
        Choose("RADIO_MODE");
        Click("buttonAddKey");
        ((ComboBox)ValueEditors[0].EditControl).SelectedIndex = 2;
        Click("buttonSet");
        Choose("SNIFF_PARAMS");
        Click("buttonAddKey");
        var elements = All(ValueEditors[0]).OfType<ElementEditorBase>().ToList();
        // Nested struct fields are named with a dot path. timeout's members show as
        // timeout.attempts and timeout.mode.
        Assert.Equal(new[] { "min_interval", "max_interval", "timeout.attempts", "timeout.mode" }, elements.Select(e => e.ElementName));
        ((NumericUpDown)elements[1].EditControl).Value = 0x30;
        ((ComboBox)elements[3].EditControl).SelectedIndex = 1;
        Click("buttonSet");
        Choose("CHANNEL_MAP");
        Click("buttonAddKey");
        Click("buttonAddValue");
        Type(ValueEditors[0], "0x0F0F");
        // 0x10000 is 65536, one past the largest 16-bit element. Set is refused and reports it by
        // element index.
        Type(ValueEditors[1], "0x10000");
        Assert.Contains("Element[1] 0x10000 is outside 0 .. 65535", SetErrors());
        Type(ValueEditors[1], "0xF0");
        Click("buttonSet");

        foreach (string[] key in typed)
        {
            Assert.Equal(key[2], Stored(key[0], LayerIndex.Layer2));
        }
        Assert.Equal("RADIO_MODE = HIGH_POWER", Stored("RADIO_MODE", LayerIndex.Layer2));
        // Only max_interval and mode were edited. The other fields keep the values the editor
        // began with.
        Assert.Equal("SNIFF_PARAMS = { 0x0002, 0x0030, { 0x1, ON } }", Stored("SNIFF_PARAMS", LayerIndex.Layer2));
        Assert.Equal("CHANNEL_MAP = { 0x0F0F, 0x00F0 }", Stored("CHANNEL_MAP", LayerIndex.Layer2));
        Restart();
        Choose("CHANNEL_MAP");
        // The store keeps zero-padded hex, but the editors show hex without leading zeros.
        Assert.Equal(new[] { "0xF0F", "0xF0" }, ValueEditors.Select(e => e.EditControl.Text));
    }

    [Fact]
    public void RawTextIsEditedAndSet()
    {
        Start();
        Choose("CHANNEL_MAP");
        Menu("View", "Raw Editor").PerformClick();
        Click("buttonAddKey");
        TextBox raw = Field<TextBox>(Editor, "textBoxRaw");
        Assert.True(raw.Visible);
        // A line break inside the raw text is accepted. The value is stored with the digits as
        // typed (0x1), not padded as the element editors store them.
        raw.Text = "{ 0x1, 0x2," + Environment.NewLine + "0x3 }";
        Assert.Empty(Click("buttonSet"));
        Assert.Equal("CHANNEL_MAP = { 0x1, 0x2, 0x3 }", Stored("CHANNEL_MAP", LayerIndex.Layer2));
    }

    [Fact]
    public void RawTextThatDoesNotParseOrIsOutOfRangeIsRefusedWithItsReason()
    {
        Start();
        Choose("CHANNEL_MAP");
        Menu("View", "Raw Editor").PerformClick();
        var refused = new[]
        {
            new[] { "CHANNEL_MAP", "0x1111, 0x2222", "CHANNEL_MAP: Invalid array format" },
            new[] { "SNIFF_PARAMS", "{ 0x0320, 0x0640 }", "SNIFF_PARAMS: \"{ 0x0320, 0x0640 }\" is not a valid value" },
            new[] { "PAIRING_KEY", "01 23", "PAIRING_KEY: \"01 23\" is not a valid value" },
            new[] { "MAX_CONNECTIONS", "99", "MAX_CONNECTIONS: 99 is outside 1 .. 7" },
            new[] { "CHANNEL_MAP", "{ }", "CHANNEL_MAP: Length 0 is outside 1 .. 5" },
        };
        foreach (string[] key in refused)
        {
            // Yes discards the failed edit left from the previous case, so the next key can be
            // chosen.
            Choose(key[0], DialogResult.Yes);
            Click("buttonAddKey");
            Field<TextBox>(Editor, "textBoxRaw").Text = key[1];
            Assert.Contains(key[2], SetErrors());
            // Every refused value leaves the layer empty. The error is shown, but nothing is
            // written.
            Assert.Empty(Stored(key[0], LayerIndex.Layer2));
        }
        // Switching the raw editor off can ask a question, which is answered Yes.
        Run(() => Menu("View", "Raw Editor").PerformClick(), (f, t) => DialogResult.Yes);
        Assert.False(Field<TextBox>(Editor, "textBoxRaw").Visible);
    }

    [Fact]
    public void ThePowerTableIsSetUnchangedInRawTextAndReadBack()
    {
        Preset("TX_POWER_TABLE", LayerIndex.Layer2, "{ { { 1, 2 }, { 3, 4, 1, 5, 6, 0 }, -10 } }");
        Start();
        Choose("TX_POWER_TABLE");
        Menu("View", "Raw Editor").PerformClick();
        // The raw view shows the value in field-name comment style, so the struct name appears as
        // a comment.
        Assert.Contains("/* TX_POWER_TABLE */", Field<TextBox>(Editor, "textBoxRaw").Text);
        // Setting the commented raw text back unchanged must succeed. This shows the raw view's
        // own output parses again.
        Assert.Empty(Click("buttonSet"));
        Restart();
        Choose("TX_POWER_TABLE");
        StructEditorPowerTable table = All(ValueEditors.Single()).OfType<StructEditorPowerTable>().Single();
        // After the restart the power-table editor shows the stored -10 in its dBm box.
        Assert.Equal(-10m, ((NumericUpDown)Field<EditorBase>(table, "numberUpDownTxdBm").EditControl).Value);
    }

    [Fact]
    public void KeysAreAddedInheritedAndDeletedWhereTheyCanBeChanged()
    {
        Start();
        Choose("TX_POWER_OFFSET");
        Assert.True(Button("buttonInheritKey").Enabled);
        // Inherit copies the value that the layer currently inherits, here the default -4, into
        // Layer2.
        Click("buttonInheritKey");
        Assert.Equal("TX_POWER_OFFSET = -4", Stored("TX_POWER_OFFSET", LayerIndex.Layer2));
        // Answering No to the delete question leaves the stored value in place.
        Assert.Equal(new[] { "Delete key from layer 'Layer2'?" }, Click("buttonDeleteKey", DialogResult.No));
        Assert.NotEmpty(Stored("TX_POWER_OFFSET", LayerIndex.Layer2));
        Click("buttonDeleteKey");
        Assert.Empty(Stored("TX_POWER_OFFSET", LayerIndex.Layer2));
        // With the key gone, the editor shows its "add value" label instead of value editors.
        Assert.True(Field<Label>(Editor, "labelAddValue").Visible);

        Choose("PAIRING_KEY");
        // PAIRING_KEY has nothing to inherit, so only Add is offered.
        Assert.False(Button("buttonInheritKey").Enabled);
        Click("buttonAddKey");
        Assert.True(Button("buttonSet").Enabled);

        Choose("BD_ADDR");
        // BD_ADDR cannot be added in Layer2. In the Factory layer MAX_CONNECTIONS can be neither
        // added nor inherited.
        Assert.False(Button("buttonAddKey").Enabled);
        Layer("Factory");
        Choose("MAX_CONNECTIONS");
        Assert.False(Button("buttonAddKey").Enabled || Button("buttonInheritKey").Enabled);
    }

    [Fact]
    public void ArrayValuesAreAddedAndDeletedWithinTheirLength()
    {
        Start();
        Choose("CHANNEL_MAP");
        Click("buttonAddKey");
        // CHANNEL_MAP holds 1 to 5 elements. Adding the key gives one editor, and four more adds
        // reach 5, where Add turns off.
        for (int count = 1; count < 5; count++)
        {
            Assert.True(Button("buttonAddValue").Enabled);
            Click("buttonAddValue");
        }
        Assert.Equal(5, ValueEditors.Count);
        Assert.False(Button("buttonAddValue").Enabled);
        Click("buttonDeleteValue", DialogResult.No);
        Assert.Equal(5, ValueEditors.Count);
        // Each delete asks and removes one element. Four go, leaving one, where Delete turns off
        // so the array cannot fall below its minimum.
        for (int count = 5; count > 1; count--)
        {
            Assert.Equal(new[] { "Delete value from layer 'Layer2'?" }, Click("buttonDeleteValue"));
        }
        Assert.Single(ValueEditors);
        Assert.False(Button("buttonDeleteValue").Enabled);
    }

    [Fact]
    public void AnArrayShowsAndSetsOnlyTheElementsOfTheLayerChosen()
    {
        Preset("CHANNEL_MAP", LayerIndex.Layer2, "{ 0x1, 0x2, 0x3 }");
        Preset("CHANNEL_MAP", LayerIndex.Layer3, "{ 0x4 }");
        Start();
        Choose("CHANNEL_MAP");
        Assert.Equal(3, ValueEditors.Count);
        Layer("Layer3");
        // Layer3 shows only its own single element, not Layer2's three.
        Assert.Equal(new[] { "0x4" }, ValueEditors.Select(e => e.EditControl.Text));
        Assert.Empty(Click("buttonSet"));
        // Setting the shown layer writes only that layer, padding the element to 0x0004.
        Assert.Equal("CHANNEL_MAP = { 0x0004 }", Stored("CHANNEL_MAP", LayerIndex.Layer3));
    }

    [Fact]
    public void TheIndexEditorsChooseTheValueShown()
    {
        Preset("BUTTON_EVENT", LayerIndex.Layer2, "0x5", 0, 0);
        Preset("BUTTON_EVENT", LayerIndex.Layer2, "0x12", 1, 2);
        Start();
        Choose("BUTTON_EVENT");
        Assert.Equal("0x5", ValueEditors.Single().EditControl.Text);
        // The index editors sit in the upper panel of the editor split: a combo box for the first
        // index and a number box for the second.
        Control indexes = Field<SplitContainer>(Editor, "splitContainerEditor").Panel1;
        ComboBox button = All(indexes).OfType<ComboBox>().Single();
        NumericUpDown slot = All(indexes).OfType<NumericUpDown>().Single();
        // Changing either index reloads the value shown for the pair (1, 2), set to 0x12 in the
        // store.
        button.SelectedIndex = 1;
        slot.Value = 2;
        Assert.Equal("0x12", ValueEditors.Single().EditControl.Text);
        button.SelectedIndex = 0;
        slot.Value = 0;
        Assert.Equal("0x5", ValueEditors.Single().EditControl.Text);
    }

    [Fact]
    public void ThePowerTableEditsAreSetAndReadBack()
    {
        Start();
        Choose("TX_POWER_TABLE");
        Click("buttonAddKey");
        StructEditorPowerTable table = All(ValueEditors.Single()).OfType<StructEditorPowerTable>().Single();
        Func<string, Control> edit = name => Field<EditorBase>(table, name).EditControl;
        ((ComboBox)edit("enumComboBasicAttenuation")).SelectedIndex = 1;
        ((NumericUpDown)edit("numberUpDownBasicQPAC")).Value = 7;
        ((ComboBox)edit("enumComboEnhAttenuation")).SelectedIndex = 1;
        ((NumericUpDown)edit("numberUpDownEnhQPAC")).Value = 8;
        Field<CheckBox>(table, "checkBoxEnhPulseShaping").Checked = true;
        ((NumericUpDown)edit("numberUpDownEnhPreDistort")).Value = 9;
        Field<CheckBox>(table, "checkBoxEnhInhibitBR").Checked = true;
        ((NumericUpDown)edit("numberUpDownTxdBm")).Value = -5;
        Assert.Empty(Click("buttonSet"));
        // Attenuation choices, the checkboxes and the numbers all land as fields of the stored
        // nested struct.
        Assert.Equal("TX_POWER_TABLE = { { { 0x04, 0x07 }, { 0x04, 0x08, 0x01, 0x01, 0x09, 0x02 }, -5 } }", Stored("TX_POWER_TABLE", LayerIndex.Layer2));
        Restart();
        Choose("TX_POWER_TABLE");
        table = All(ValueEditors.Single()).OfType<StructEditorPowerTable>().Single();
        // Read back after a restart, the controls show the stored values again. The unchecked EDR
        // box stays false.
        Assert.Equal(new object[] { "More", 8m, true, true, false, -5m },
            new object[] { edit("enumComboEnhAttenuation").Text, ((NumericUpDown)edit("numberUpDownEnhQPAC")).Value, Field<CheckBox>(table, "checkBoxEnhPulseShaping").Checked,
                Field<CheckBox>(table, "checkBoxEnhInhibitBR").Checked, Field<CheckBox>(table, "checkBoxEnhInhibitEDR").Checked, ((NumericUpDown)edit("numberUpDownTxdBm")).Value });
    }

    [Fact]
    public void LeavingAnUnsavedEditAsksToDiscardIt()
    {
        Preset("MAX_CONNECTIONS", LayerIndex.Layer2, "5");
        Start();
        Choose("MAX_CONNECTIONS");
        Type(ValueEditors.Single(), "6");
        // Typing marks the edit unsaved. Choosing another key asks once, and No keeps both the
        // selection and the editor on MAX_CONNECTIONS.
        Assert.Equal(new[] { "Edit is still in progress. Discard changes?" }, Choose("RADIO_MODE", DialogResult.No));
        Assert.Equal("1 (0x0001) : Maximum connections", Field<Label>(Editor, "labelValueName").Text);
        Assert.Equal("MAX_CONNECTIONS", Field<AdvTree>(mWindow, "mKeyList").SelectedNode.Cells[1].Text);
        Assert.Single(Choose("RADIO_MODE", DialogResult.Yes));
        Assert.Equal("4 (0x0004) : Radio mode", Field<Label>(Editor, "labelValueName").Text);
        // Discarding leaves the earlier stored 5, since Set was never clicked for the typed 6.
        Assert.Equal("MAX_CONNECTIONS = 5", Stored("MAX_CONNECTIONS", LayerIndex.Layer2));
    }

    [Fact]
    public void TheKeyListSortsByEachColumnBothWays()
    {
        Start();
        foreach (KeyColumn column in Enum.GetValues(typeof(KeyColumn)))
        {
            // Only the name column compares without case. The first click sorts ascending and the
            // second descending, both checked against the texts read before sorting.
            StringComparer order = column == KeyColumn.Name ? StringComparer.CurrentCultureIgnoreCase : StringComparer.CurrentCulture;
            List<string> texts = KeyNodes.Select(n => n.Cells[(int)column].Text).ToList();
            Menu("Sort", "Sort by " + column).PerformClick();
            Assert.Equal(texts.OrderBy(t => t, order), KeyNodes.Select(n => n.Cells[(int)column].Text));
            Menu("Sort", "Sort by " + column).PerformClick();
            Assert.Equal(texts.OrderByDescending(t => t, order), KeyNodes.Select(n => n.Cells[(int)column].Text));
        }
        Node keys = new Node("keys");
        foreach (string name in new[] { "B", "A", "C" })
        {
            Node key = new Node(name);
            key.Cells.Add(new Cell(name == "C" ? "y" : "x"));
            keys.Nodes.Add(key);
        }
        // The comparer orders by cell 1 descending, so C with "y" comes first. The tie between A
        // and B falls to cell 0, also descending, giving B before A.
        keys.Nodes.Sort(new Level1NodeComparer2Reverse(1, 0));
        Assert.Equal("C B A", string.Join(" ", keys.Nodes.Cast<Node>().Select(n => n.Text)));
    }

    [Fact]
    public void CreateStoreMakesTheStoreValuesAreWrittenToAndCancelMakesNone()
    {
        Start();
        Run(() => Menu("File", "Create Store...").PerformClick(), (dialog, text) =>
        {
            // Location index 1 is what the store reports as NVS_STORE_TYPE_MTP in the check below.
            Field<ComboBox>(dialog, "comboBoxStoreLocation").SelectedIndex = 1;
            Field<NumericUpDown>(dialog, "numberUpDownStoreId").Value = 0x1002;
            Field<NumericUpDown>(dialog, "numericUpDownStoreSize").Value = 2048;
            return DialogResult.OK;
        });
        // A cancelled second dialog adds no store, so exactly one exists.
        Run(() => Menu("File", "Create Store...").PerformClick(), (dialog, text) => DialogResult.Cancel);
        KeyStore store = Facade().Stores.Single();
        Assert.Equal(new object[] { DeviceNvsTypes.NVS_STORE_TYPE_MTP, 0x1002, 2048, 0 }, new object[] { store.Location, store.Id, store.SizeInBytes, store.LinkedApplicationId });

        AddValue("MAX_CONNECTIONS", "4");
        Click("buttonSet");
        // The saved line for the new value ends with the store id, 4098 being 0x1002.
        Assert.Contains(File.ReadAllLines(mStore), line => line.StartsWith("1/1/2/\t4") && line.EndsWith("\t4098"));
    }

    [Fact]
    public void TheLogViewerShowsTheLogClearsItAndHides()
    {
        // The program's private StartLog is called through reflection. The handler it returns is
        // disposed at the end.
        using ((MessageHandler)typeof(MainForm).Assembly.GetType("TELDEDOR.HostTools.ConfigApp.Program").GetMethod("StartLog", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Static).Invoke(null, null))
        {
            Start();
            Menu("View", "Log").PerformClick();
            Log4NetSimpleViewer viewer = Field<Log4NetSimpleViewer>(mWindow, "mLogViewer");
            MessageHandler.StatusInfo("store made");
            // The viewer shows the log from a watcher thread, so the loop is pumped long enough
            // for the line to appear.
            Pump(1200);
            TextBox log = Field<TextBox>(viewer, "textBox1");
            Assert.Contains("INFO  Info: store made", log.Text);
            Field<Button>(viewer, "buttonClearLog").PerformClick();
            Assert.Empty(log.Text);
            viewer.Close();
            Assert.False(viewer.Visible);
            // Closing the viewer stops its watcher thread. A viewer never shown must also let that
            // thread end, within two seconds, once disposed.
            Assert.False(Field<System.Threading.Thread>(viewer, "logWatcher").IsAlive);
            mWindow.Close();
            Log4NetSimpleViewer unshown = new Log4NetSimpleViewer();
            unshown.Dispose();
            Assert.True(Field<System.Threading.Thread>(unshown, "logWatcher").Join(2000));
        }
    }

    [Fact]
    public void ValuesThatBreakTheirKeysRulesAreRefused()
    {
        Start();
        var refused = new[]
        {
            new[] { "MAX_CONNECTIONS", "9", "9 is outside 1 .. 7" },
            new[] { "TX_POWER_OFFSET", "x", "'x' is not a number" },
            new[] { "DEVICE_NAME", "", "Length 0 is outside 1 .. 32" },
            new[] { "PAIRING_KEY", "0G", "'0G' is not a hex byte" },
        };
        foreach (string[] key in refused)
        {
            AddValue(key[0], key[1]);
            Assert.Contains(key[2], SetErrors());
            Assert.Empty(Stored(key[0], LayerIndex.Layer2));
            // Removes the added key before the next key is chosen, answering the delete question
            // Yes.
            Click("buttonDeleteKey");
        }
    }
}
