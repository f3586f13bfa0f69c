/*
 * Exercises the memory configuration program on a copy of a sample project, one fresh temp folder
 * per test. Load performs the same steps as opening a project: set the project path, then parse
 * the store file and then the heap header. Tests then change controls or call private handlers by
 * name, and read the store table rows and labels. Apply writes the store and heap files, and later
 * Loads check that they read back. Two tests run the real start-up instead: one through the open
 * dialog in-process, the other as a separate process closed with a keystroke.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using DevComponents.AdvTree;
using TELDEDOR.HostTools.Common.Dialogs;
using TELDEDOR.HostTools.MemConfigApp;
using Xunit;
using static ModalAnswers;
using QHT = TELDEDOR.HostTools.Common.Util.Registry;

public class MemConfigAppTests
{
    private readonly string mDir;

    public MemConfigAppTests()
    {
        // Every test gets its own copy of the sample files, so files written by Apply never reach
        // another test.
        mDir = Path.Combine(Path.GetTempPath(), "memconfig-" + Guid.NewGuid().ToString("N"));
        Directory.CreateDirectory(mDir);
        foreach (string file in Directory.GetFiles(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Sample")))
        {
            File.Copy(file, Path.Combine(mDir, Path.GetFileName(file)));
        }
        // The flash type is static and would otherwise carry over from an earlier test in the same
        // process.
        MemConfigAppUI.mFlashType = null;
    }

    private string Xip { get { return Path.Combine(mDir, "sample.xip"); } }

    /// <summary>The program with the sample project loaded as the open dialog would.</summary>
    private MemConfigAppUI Load()
    {
        MemConfigAppUI app = new MemConfigAppUI();
        SetField(app, "mProjectFile", Xip);
        // The store file is parsed before the heap header, matching the open-dialog path.
        Call(app, "ParseStoreFile");
        Call(app, "ParseHeapHeaderFile");
        return app;
    }

    private static T Get<T>(MemConfigAppUI app, string name) { return Field<T>(app, name); }

    private static string[] Rows(MemConfigAppUI app)
    {
        // Each row becomes its cell texts joined by commas: memory, type, id, size, a flag and a
        // file name.
        return Get<AdvTree>(app, "tblStore").Nodes.Cast<Node>().Select(n => string.Join(",", n.Cells.Select(c => c.Text))).ToArray();
    }

    [Fact]
    public void StartOpensTheProjectFromTheKeptFolderAndLoadsIt()
    {
        // Stores the project path where the program looks for its last folder, so the open dialog
        // starts there.
        new QHT().Strings["XipPath"] = Xip;
        MemConfigAppUI app = new MemConfigAppUI();
        Run(() =>
        {
            app.Show();
            // Waits at most 200 × 20 ms, about 4 s, for the title to show the loaded folder.
            for (int i = 0; i < 200 && !app.Text.Contains(mDir); i++)
            {
                Application.DoEvents();
                Thread.Sleep(20);
            }
        }, (form, text) =>
        {
            // The file name alone opens it only when the dialog starts in the kept folder.
            All(form).OfType<ComboBox>().First(c => c.GetType() == typeof(ComboBox) && !c.Text.Contains("*")).Text = "sample.xip";
            All(form).OfType<Button>().First(b => b.Text == "Open").PerformClick();
            // None lets the Open button close the dialog itself.
            return DialogResult.None;
        });

        Assert.Equal("Memory Configuration Application - " + mDir, app.Text);
        // These three rows are the sample project's stores.
        Assert.Equal(new[] { "FLASH,APP,1,8192,False,", "MTP,CONF,2,64,False,", "FLASH,USER,3,4096,True,user.bin" }, Rows(app));
        Assert.Equal("CSR 1021", Get<ComboBox>(app, "cmbBoxChipType").Text);
        Assert.Equal("Adesto AT25X021A", Get<ComboBox>(app, "cmbBoxFlashSize").Text);
        Assert.Equal(64, Get<NumericUpDown>(app, "numUpDownMaxMtu").Value);
        Assert.Equal(50, Get<NumericUpDown>(app, "numUpDownMpsSize").Value);
        Assert.Equal("Single Bank (16KB)", Get<ComboBox>(app, "cmbBoxDataRam").Text);
        Assert.Equal("64 Bytes / 2 KBits", Get<Label>(app, "lblMtpSize").Text);
        app.Close();
    }

    [Fact]
    public void CancelInTheOpenDialogEndsTheProgram()
    {
        string exe = typeof(MemConfigAppUI).Assembly.Location;
        ProcessStartInfo start = new ProcessStartInfo("mono", "\"" + exe + "\"") { UseShellExecute = false, WorkingDirectory = Path.GetDirectoryName(exe) };
        using (Process app = Process.Start(start))
        {
            // Waits for a window titled exactly "Open" and sends Escape to it. The cancelled
            // dialog must end the program with exit code 1.
            Xdotool("search --sync --name ^Open$ key --window %1 Escape");
            Assert.True(app.WaitForExit(20000));
            Assert.Equal(1, app.ExitCode);
        }
    }

    private static void Xdotool(string args)
    {
        // Each xdotool call is capped at 20 s and must succeed.
        using (Process p = Process.Start(new ProcessStartInfo("timeout", "20 xdotool " + args) { UseShellExecute = false }))
        {
            p.WaitForExit();
            Assert.Equal(0, p.ExitCode);
        }
    }

    [Fact]
    public void ChipAndFlashChoicesChangeTheBarsAndTheEditorsMemories()
    {
        MemConfigAppUI app = Load();
        Assert.Equal("64 Bytes / 2 KBits", Get<Label>(app, "lblMtpSize").Text);
        Assert.Equal("96 KBits / 2 MBits", Get<Label>(app, "lblFlashSize").Text);

        Get<ComboBox>(app, "cmbBoxChipType").Text = "CSR B31024 Auto";
        // With this chip and no flash, the MTP bar is disabled, both size labels clear, and the
        // flash label says no flash is present.
        Get<ComboBox>(app, "cmbBoxFlashSize").Text = "No Flash";

        Assert.False(Get<ProgressBar>(app, "barMtpProgress").Enabled);
        Assert.Equal("", Get<Label>(app, "lblMtpSize").Text);
        Assert.Equal("", Get<Label>(app, "lblFlashSize").Text);
        Assert.Equal("Flash not present", Get<Label>(app, "lblFlashSizeAndSector").Text);
        using (formStoreEditor editor = new formStoreEditor(Get<System.Collections.Generic.List<MemConfigAppUI.StoreDetails>>(app, "mStoreList")))
        {
            // The store editor, built from the same store list, then offers OTP as its only
            // memory.
            Assert.Equal(new object[] { MemConfigAppUI.MemoryType.OTP }, Field<ComboBox>(editor, "cmbBoxMemory").Items.Cast<object>());
        }
    }

    [Fact]
    public void AddStoreRefusesADuplicateIdThenAddsTheAlignedRow()
    {
        MemConfigAppUI app = Load();
        int shown = 0;
        var messages = Run(() => Call(app, "addrow_Click", null, EventArgs.Empty), (form, text) =>
        {
            if (form is formStoreEditor)
            {
                Field<ComboBox>(form, "cmbBoxMemory").Text = "OTP";
                Field<ComboBox>(form, "cmbBoxStoreType").Text = "USER";
                // The first dialog asks for id 2, which the CONF store already has. It is refused
                // with a message and shown again, and the second time uses 9.
                Field<NumericUpDown>(form, "numUpDownStoreId").Value = ++shown == 1 ? 2 : 9;
                Field<NumericUpDown>(form, "numUpDownStoreSize").Value = 20;
            }
            return DialogResult.OK;
        });

        // Messages starting "Add", and empty ones, are masked to empty strings, so only the
        // duplicate-id text is compared exactly.
        Assert.Equal(new[] { "", "Store with Id 2 already exist, must be unique", "" }, messages.Select(m => m.StartsWith("Add") || m == "" ? "" : m));
        // A requested size of 20 is shown as 24 in the new row.
        Assert.Equal("OTP,USER,9,24,False,", Rows(app).Last());
        Assert.Equal("24 Bytes / 512 KBits", Get<Label>(app, "lblOtpSize").Text);
    }

    [Fact]
    public void WithNoAppStoreTheIdIsFixedForAnAppStoreOnlyAndAConfStoreIsAdded()
    {
        MemConfigAppUI app = Load();
        AdvTree table = Get<AdvTree>(app, "tblStore");
        table.SelectedNode = table.Nodes[0];
        // Row 0 is the APP store, so the project now has none.
        Call(app, "deleteRow_Click", null, EventArgs.Empty);
        var locked = new System.Collections.Generic.List<bool>();
        Run(() => Call(app, "addrow_Click", null, EventArgs.Empty), (form, text) =>
        {
            if (form is formStoreEditor)
            {
                NumericUpDown id = Field<NumericUpDown>(form, "numUpDownStoreId");
                // With no APP store, the dialog first fixes the id at 1 and disables it. Choosing
                // CONF enables it again, as the second entry shows.
                locked.Add(!id.Enabled && id.Value == 1);
                Field<ComboBox>(form, "cmbBoxStoreType").Text = "CONF";
                locked.Add(!id.Enabled);
                id.Value = 4;
            }
            return DialogResult.OK;
        });

        Assert.Equal(new[] { true, false }, locked);
        Assert.Equal("FLASH,CONF,4,8192,False,", Rows(app).Last());
    }

    [Fact]
    public void DeleteDragAndHoverWorkOnTheRows()
    {
        MemConfigAppUI app = Load();
        AdvTree table = Get<AdvTree>(app, "tblStore");
        // Delete with nothing selected only shows a message.
        Assert.Equal(new[] { "No store selected." }, Run(() => Call(app, "deleteRow_Click", null, EventArgs.Empty)));

        table.SelectedNode = table.Nodes[1];
        Call(app, "deleteRow_Click", null, EventArgs.Empty);
        Assert.Equal(2, Get<System.Collections.Generic.List<MemConfigAppUI.StoreDetails>>(app, "mStoreList").Count);
        Assert.Equal(new[] { "FLASH,APP,1,8192,False,", "FLASH,USER,3,4096,True,user.bin" }, Rows(app));

        Node user = table.Nodes[1];
        System.Drawing.Point top = table.PointToScreen(new System.Drawing.Point(5, 20));
        // Dropping the USER row at a point near the top of the table moves it to the first row.
        Call(table, "OnDragDrop", new DragEventArgs(new DataObject(user), 0, top.X, top.Y, DragDropEffects.Move, DragDropEffects.Move));
        Assert.Equal("FLASH,USER,3,4096,True,user.bin", Rows(app)[0]);
        Call(app, "applyButton_Click", null, EventArgs.Empty);
        string[] written = File.ReadAllLines(Path.Combine(mDir, "app.stores")).Where(l => !l.StartsWith("#")).ToArray();
        // Apply writes the rows to app.stores in table order, skipping comment lines starting "#".
        Assert.Equal(new[] { "User Store, FLASH, USER, 3, 4096, Yes, user.bin, ", "App Store, FLASH, APP, 1, 8192, No, , " }, written);

        // The load handler is called so the table's mouse handling is in place. Hovering the first
        // row then shows its file name as the tooltip.
        Call(app, "MemConfigApp_Load", null, EventArgs.Empty);
        Call(table, "OnMouseMove", new MouseEventArgs(MouseButtons.None, 0, 5, 20, 0));
        Assert.Equal("user.bin", Get<ToolTip>(app, "mToolTip").GetToolTip(table));
    }

    [Fact]
    public void MemorySettingsMoveTheAppRamBarUntilRamRunsOut()
    {
        MemConfigAppUI app = Load();
        ProgressBar bar = Get<ProgressBar>(app, "barAppRamProgress");
        // With 16384 bytes of RAM the start value is (128 + 50) × 100 / 16384, which integer
        // division makes 1.
        Assert.Equal((2 * 64 + 50) * 100 / 16384, bar.Value);

        Get<NumericUpDown>(app, "numUpDownMaxConnChannels").Value = 0;
        // With no connection channels the MPS box is disabled.
        Assert.Equal(2 * 2 * 64 * 100 / 16384, bar.Value);
        Assert.False(Get<NumericUpDown>(app, "numUpDownMpsSize").Enabled);

        var messages = Run(() => Get<ComboBox>(app, "cmbBoxDataRam").Text = "Data Ram (small)");
        Assert.Empty(messages);
        Get<NumericUpDown>(app, "numUpDownMaxConnChannels").Value = 1;
        messages = Run(() => Get<NumericUpDown>(app, "numUpDownMpsSize").Value = 7000);
        // After "Data Ram (small)" the limit is 6188 bytes. MPS 7000 needs (128 + 7000) × 100 /
        // 6188 = 115 %, so a warning shows and the bar stops at 100.
        Assert.Equal(new[] { "Insufficient RAM, consider enabling Data RAM: \"Single Bank\"" }, messages);
        Assert.Equal(100, bar.Value);
        Assert.Equal("ERROR (" + (2 * 64 + 7000) * 100 / 6188 + "%)", Get<Label>(app, "lblAppRamSize").Text);

        // 40000 gives 648 % and only updates the label. Apply still saves it, and the following
        // Load reads it back.
        Run(() => Get<NumericUpDown>(app, "numUpDownMpsSize").Value = 40000);
        Assert.Equal("ERROR (" + (2 * 64 + 40000) * 100 / 6188 + "%)", Get<Label>(app, "lblAppRamSize").Text);
        Call(app, "applyButton_Click", null, EventArgs.Empty);
        Run(() => app = Load());
        Assert.Equal(40000, Get<NumericUpDown>(app, "numUpDownMpsSize").Value);
    }

    [Fact]
    public void ApplyWritesTheFilesThatTheNextStartLoads()
    {
        MemConfigAppUI app = Load();
        Get<NumericUpDown>(app, "numUpDownWhiteList").Value = 7;
        Get<ComboBox>(app, "cmbBoxFlashSize").Text = "Eon EN25F20A";
        Call(app, "applyButton_Click", null, EventArgs.Empty);
        // A second Apply must not add duplicate entries to the project file. Each file entry stays
        // single, and each property line stays at two.
        Call(app, "applyButton_Click", null, EventArgs.Empty);

        string[] xip = File.ReadAllLines(Xip);
        Assert.Single(xip, l => l.Contains("<file path=\"app.stores\" />"));
        Assert.Single(xip, l => l.Contains("<file path=\"heap_config.h\" />"));
        Assert.Equal(2, xip.Count(l => l.Contains("<property key=\"custom_store_config\" >app.stores</property>")));
        Assert.Equal(2, xip.Count(l => l.Contains("<property key=\"data_ram\" >1</property>")));
        Assert.Contains("    config.max_whitelist_entries = APP_BONDED_DEVICES_MAX;", File.ReadAllLines(Path.Combine(mDir, "heap_config.c")));
        Assert.Contains("#define APP_BONDED_DEVICES_MAX (7)", File.ReadAllLines(Path.Combine(mDir, "heap_config.h")));

        MemConfigAppUI again = Load();
        Assert.Equal(Rows(app), Rows(again));
        Assert.Equal(7, Get<NumericUpDown>(again, "numUpDownWhiteList").Value);
        Assert.Equal("Eon EN25F20A", Get<ComboBox>(again, "cmbBoxFlashSize").Text);
        Assert.Equal("CSR 1021", Get<ComboBox>(again, "cmbBoxChipType").Text);
    }

    [Fact]
    public void OkNeedsAConfStoreThenShowsAndCopiesTheKey()
    {
        MemConfigAppUI app = Load();
        var messages = Run(() => Call(app, "ok_Click", null, EventArgs.Empty));
        // The key text uses Environment.NewLine, while the message joins its parts with "\n".
        string key = "subsystem=ble" + Environment.NewLine + "device=mtp" + Environment.NewLine + "store=2" + Environment.NewLine + "record_store_info = 0xF8000001, 0x800";
        Assert.StartsWith("Write record_store_info CS Key to the htf file, press OK to copy the Key:\n" + key + "\n\n", Assert.Single(messages));
        // The key also goes to the clipboard, so the message's OK copies it.
        Assert.Equal(key, Clipboard.GetText());

        AdvTree table = Get<AdvTree>(app = Load(), "tblStore");
        table.SelectedNode = table.Nodes[1];
        Call(app, "deleteRow_Click", null, EventArgs.Empty);
        // With the CONF store deleted, OK is refused, since at least one CONF store is needed.
        Assert.Equal(new[] { "There must be atleast 1 store of type \"CONF\"" }, Run(() => Call(app, "ok_Click", null, EventArgs.Empty)));
    }

    [Fact]
    public void SystemMenuAboutOpensTheAboutDialog()
    {
        MemConfigAppUI app = new MemConfigAppUI();
        // 0x0112 is WM_SYSCOMMAND. Sent with item id 1, the window opens its About dialog, which
        // the answer callback captures.
        Message about = Message.Create(app.Handle, 0x0112, (IntPtr)1, IntPtr.Zero);
        Form shown = null;
        Run(() => Call(app, "WndProc", about), (form, text) => { shown = form; return DialogResult.OK; });
        Assert.IsType<AboutDialog>(shown);
    }
}
