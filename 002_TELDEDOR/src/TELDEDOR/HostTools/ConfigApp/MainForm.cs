/*
 * Builds a two-pane window: a tree with one node per subsystem, each holding one node per key,
 * beside an editor showing the selected key in the selected layer. The constructor fills the
 * columns, sort menu, tree and layer list, then attaches the layer handler only after setting the
 * initial index, so setup never runs it. Both change handlers ask the editor to settle any edit
 * before switching, and put the old choice back if it refuses. Creating a store points every layer
 * at it, and closing the form also closes the log viewer.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Windows.Forms;
using DevComponents.AdvTree;
using ColumnHeader = DevComponents.AdvTree.ColumnHeader;
using TELDEDOR.HostTools.Common.Util;
using TELDEDOR.HostTools.ConfigApp.Controls;
using TELDEDOR.HostTools.ConfigApp.Properties;
using TELDEDOR.Hyd.ConfigurationTools;

namespace TELDEDOR.HostTools.ConfigApp
{
    /// <summary>
    /// The keys of the loaded metadata, a subsystem node over its keys in KeyColumn's columns,
    /// beside the KeyEditor showing the chosen key in the chosen layer. The menus sort the list,
    /// switch the raw text editor, create a key store and show the log.
    /// </summary>
    public class MainForm : Form
    {
        private readonly FrameworkFacade mFramework;
        private readonly List<Layer> mLayers = new List<Layer>();
        private readonly AdvTree mKeyList = new AdvTree { Dock = DockStyle.Fill, GridRowLines = true };
        private readonly KeyEditor mKeyEditor = new KeyEditor { Dock = DockStyle.Fill };
        private readonly ToolStripComboBox mLayerBox = new ToolStripComboBox { DropDownStyle = ComboBoxStyle.DropDownList };
        private readonly ToolStripMenuItem mRawEditorItem = new ToolStripMenuItem("&Raw Editor");
        private readonly List<ToolStripMenuItem> mSortItems = new List<ToolStripMenuItem>();
        private Log4NetSimpleViewer mLogViewer;
        /// <summary>
        /// The node the editor currently shows, kept so a refused switch can restore it; null until
        /// a key is first chosen.
        /// </summary>
        private Node mShownNode;
        /// <summary>
        /// An index into both mLayers and mLayerBox's items, which line up because one loop fills
        /// both.
        /// </summary>
        private int mShownLayer;
        /// <summary>
        /// Together with mSortDescending, the current sort, which a sort item's click reads to
        /// decide whether to flip the direction.
        /// </summary>
        private KeyColumn mSortColumn = KeyColumn.PSID;
        private bool mSortDescending;

        public MainForm(FrameworkFacade framework)
        {
            mFramework = framework;
            Text = AssemblyInfo.Title();
            ClientSize = new Size(1040, 640);

            ToolStripMenuItem lSortMenu = new ToolStripMenuItem("&Sort");
            foreach (KeyColumn lColumn in Enum.GetValues(typeof(KeyColumn)))
            {
                // SortBy uses the column's enum value as the cell index, so the enum's order must
                // match the cells each key node gets below.
                ColumnHeader lHeader = new ColumnHeader { Name = lColumn.ToString(), Text = lColumn.ToString() };
                lHeader.Width.Absolute = 140;
                mKeyList.Columns.Add(lHeader);
                // Copies the column so each click delegate keeps its own iteration's value.
                KeyColumn lSortColumn = lColumn;
                // Clicking the column already sorted ascending sorts it descending; any other
                // click sorts ascending. For example, with PSID ascending, a PSID click gives
                // descending and a second gives ascending again.
                ToolStripMenuItem lItem = new ToolStripMenuItem(string.Format(CultureInfo.CurrentCulture, Resources.SortByX0, lColumn), null,
                    delegate { SortBy(lSortColumn, lSortColumn == mSortColumn && !mSortDescending); })
                {
                    ToolTipText = string.Format(CultureInfo.CurrentCulture, Resources.SortsTheTableByTheX0, lColumn),
                    Tag = lColumn,
                };
                mSortItems.Add(lItem);
                lSortMenu.DropDownItems.Add(lItem);
            }

            foreach (Subsystem lSubsystem in framework.Subsystems)
            {
                Node lSubsystemNode = new Node(lSubsystem.Name) { Expanded = true };
                foreach (Metadata lKey in lSubsystem.Keys)
                {
                    // Only key nodes get a NodeData tag; the selection handler uses its absence to
                    // ignore subsystem nodes.
                    Node lNode = new Node(MetadataHelpers.DisplayName(lKey)) { Tag = new NodeData(framework, lSubsystem, lKey) };
                    lNode.Cells.Add(new Cell(lKey.Name));
                    // A fixed width of four hex digits (42 becomes 0x002A) keeps text order equal
                    // to numeric order for PSIDs up to 0xFFFF.
                    lNode.Cells.Add(new Cell(string.Format(CultureInfo.InvariantCulture, "0x{0:X4}", lKey.Psid)));
                    lSubsystemNode.Nodes.Add(lNode);
                }
                mKeyList.Nodes.Add(lSubsystemNode);
            }
            // Also sets the initial check and arrow on the PSID sort item.
            SortBy(KeyColumn.PSID, false);
            mKeyList.SelectedNodeChanged += KeyList_SelectedNodeChanged;

            // Factory up to Firmware; values are written to the store made last, if any.
            KeyStore lStore = framework.Stores.LastOrDefault();
            for (LayerIndex lIndex = LayerIndex.Factory; lIndex <= LayerIndex.Firmware; lIndex++)
            {
                // With no store made yet, each layer's StoreId is 0.
                mLayers.Add(new Layer { Index = lIndex, Name = lIndex.ToString(), StoreId = lStore == null ? 0 : lStore.Id });
                mLayerBox.Items.Add(lIndex.ToString());
            }
            // The list starts at Factory, so index 1 is Layer2.
            mShownLayer = 1;
            mLayerBox.SelectedIndex = mShownLayer;
            mKeyEditor.Layer = mLayers[mShownLayer];
            mLayerBox.SelectedIndexChanged += LayerBox_SelectedIndexChanged;

            // Flips the editor mode and keeps the menu check in step with it.
            mRawEditorItem.Click += delegate
            {
                mKeyEditor.UseRawEditor = !mKeyEditor.UseRawEditor;
                mRawEditorItem.Checked = mKeyEditor.UseRawEditor;
            };
            MenuStrip lMenu = new MenuStrip();
            lMenu.Items.Add(new ToolStripMenuItem("&File", null,
                new ToolStripMenuItem("&Create Store...", null, CreateStore_Click),
                new ToolStripMenuItem("E&xit", null, delegate { Close(); })));
            lMenu.Items.Add(new ToolStripMenuItem("&View", null, mRawEditorItem, new ToolStripMenuItem("&Log", null, ShowLog_Click)));
            lMenu.Items.Add(lSortMenu);
            ToolStrip lTools = new ToolStrip(new ToolStripLabel("Layer:"), mLayerBox);

            // The size is set before SplitterDistance so that 420 fits, and the fixed first panel
            // keeps the key list's width when the window resizes.
            SplitContainer lSplit = new SplitContainer { Size = ClientSize, FixedPanel = FixedPanel.Panel1 };
            lSplit.SplitterDistance = 420;
            lSplit.Dock = DockStyle.Fill;
            lSplit.Panel1.Controls.Add(mKeyList);
            lSplit.Panel2.Controls.Add(mKeyEditor);
            // Docking is laid out from the last-added control back, so the menu takes the top, the
            // tool strip sits beneath it and the split fills the rest.
            Controls.Add(lSplit);
            Controls.Add(lTools);
            Controls.Add(lMenu);
            MainMenuStrip = lMenu;
        }

        /// <summary>
        /// Sorts each subsystem's keys by the column, by name without regard to case, otherwise
        /// by the column's text and then by name; the sort item shows the direction.
        /// </summary>
        private void SortBy(KeyColumn column, bool descending)
        {
            mSortColumn = column;
            mSortDescending = descending;
            int lColumn = (int)column;
            // Name is compared on its own; any other column uses Name to break ties.
            IComparer lComparer = column == KeyColumn.Name
                ? (descending ? new Level1NodeComparer1Reverse(lColumn) : new Level1NodeComparer1(lColumn))
                : (descending ? new Level1NodeComparer2Reverse(lColumn, (int)KeyColumn.Name) : new Level1NodeComparer2(lColumn, (int)KeyColumn.Name));
            foreach (Node lSubsystemNode in mKeyList.Nodes)
            {
                // Only keys within each subsystem are reordered; subsystem nodes keep their order.
                lSubsystemNode.Nodes.Sort(lComparer);
            }
            foreach (ToolStripMenuItem lItem in mSortItems)
            {
                // Only the active column's item shows an arrow, up for ascending and down for
                // descending.
                lItem.Image = (KeyColumn)lItem.Tag != column ? null : descending ? Resources.Down : Resources.Up;
                lItem.Checked = (KeyColumn)lItem.Tag == column;
            }
        }

        /// <summary>Shows the chosen key, once an edit in progress on the shown key is settled.</summary>
        private void KeyList_SelectedNodeChanged(object sender, EventArgs e)
        {
            Node lNode = mKeyList.SelectedNode;
            // Returning on the shown node matters: restoring the selection below raises this event
            // again, and this check ends it without asking the editor a second time.
            if (lNode == mShownNode || lNode == null || !(lNode.Tag is NodeData))
            {
                return;
            }
            if (!mKeyEditor.ConfirmEditCompleted())
            {
                // Puts the selection back on the shown node when the editor keeps the edit open.
                mKeyList.SelectedNode = mShownNode;
                return;
            }
            mShownNode = lNode;
            mKeyEditor.NodeData = (NodeData)lNode.Tag;
        }

        private void LayerBox_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Also ends the re-raised event after the index is restored below.
            if (mLayerBox.SelectedIndex == mShownLayer)
            {
                return;
            }
            if (!mKeyEditor.ConfirmEditCompleted())
            {
                mLayerBox.SelectedIndex = mShownLayer;
                return;
            }
            mShownLayer = mLayerBox.SelectedIndex;
            mKeyEditor.Layer = mLayers[mShownLayer];
        }

        /// <summary>Makes the store the dialog describes; the layers' values are written to it from then on.</summary>
        private void CreateStore_Click(object sender, EventArgs e)
        {
            using (CreateStoreDialog lDialog = new CreateStoreDialog())
            {
                if (lDialog.ShowDialog(this) == DialogResult.OK)
                {
                    mFramework.CreateStore(lDialog.StoreLocation, lDialog.StoreId, lDialog.StoreSizeInBytes, lDialog.LinkedApplicationId);
                    // Every layer is repointed, replacing whatever store it held.
                    mLayers.ForEach(l => l.StoreId = lDialog.StoreId);
                }
            }
        }

        private void ShowLog_Click(object sender, EventArgs e)
        {
            // Made once on first use and reused afterwards; Activate brings it to the front when
            // it is already open.
            if (mLogViewer == null)
            {
                mLogViewer = new Log4NetSimpleViewer();
            }
            mLogViewer.Show();
            mLogViewer.Activate();
        }

        /// <summary>Closing the log viewer ends its watcher, which would otherwise keep the program running.</summary>
        protected override void OnFormClosed(FormClosedEventArgs e)
        {
            if (mLogViewer != null)
            {
                mLogViewer.Close();
                mLogViewer.Dispose();
            }
            base.OnFormClosed(e);
        }
    }
}
