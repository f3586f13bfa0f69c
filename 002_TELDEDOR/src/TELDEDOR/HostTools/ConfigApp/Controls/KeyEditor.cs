/*
 * Provides a Windows Forms control for viewing and editing one configuration key of a selected
 * node in a selected layer. Setting NodeData rebuilds the index editors, one per table index, and
 * a value editor chosen by metadata type, while Layer selects which layer is read and written.
 * Both end in ShowEditor and RefreshData, which choose between the structured editor panel, the
 * raw HtfText text box and the 'no values' label, then load the stored value. Edits mark the
 * control dirty; Set validates the edits, serializes them to HtfText and writes them through
 * NodeData.SetValue at the current indexes. After most changes, SetButtonEnables recomputes the
 * button states from read-only status, array length limits and the active editor's position.
 */
using System;
using System.Globalization;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;
using System.Reflection;

using TELDEDOR.Hyd.ConfigurationTools;
using TELDEDOR.HostTools.Common.Util;
using TELDEDOR.HostTools.ConfigApp;
using TELDEDOR.HostTools.Common.EngineFrameworkClr;

namespace TELDEDOR.HostTools.ConfigApp.Controls
{
    /// <summary>
    /// NodeData being null is the only empty state the control displays. ShowEditor hides the
    /// button panel in that state, so the click handlers, which read mNodeData and mLayer directly,
    /// run only while a node is selected.
    /// </summary>
    public sealed class KeyEditor : UserControl
    {
        /// <summary>
        /// Current table index values, one per table index, kept in the order of the index editors
        /// in splitContainerEditor.Panel1. They are passed to GetValues and SetValue to address the
        /// row being edited.
        /// </summary>
        private int[] mIndexes;
        /// <summary>
        /// Value editor that last got focus or was selected; array delete, insert and move act on
        /// it. It is set to null whenever the editor it points at is disposed.
        /// </summary>
        private ValueEditorBase mActiveValueEditor;
        /// <summary>
        /// Result of AddValueEditor for the node's first editor. When false, ShowEditor shows the
        /// raw text editor even if mUseRawEditor is off.
        /// </summary>
        private bool mIsEditTypeKnown;
        /// <summary>
        /// Set by any change in a value editor or the raw text. It is cleared only by a successful
        /// write in SaveValues(string) or by the user agreeing to discard in ConfirmEditCompleted.
        /// </summary>
        private bool mIsDirty;
        private NodeData mNodeData;
        private Layer mLayer;
        /// <summary>
        /// When true, ShowEditor prefers the raw HtfText editor over the structured value editors.
        /// </summary>
        private bool mUseRawEditor;

        public KeyEditor()
        {
            MessageHandler.DebugEntry();

            // Must run first, because it creates the child controls that the following lines
            // touch.
            InitializeComponent();

            this.BorderStyle = BorderStyle.Fixed3D;
            this.labelOid.Text = string.Empty;

            MessageHandler.DebugExit();
        }

        public event EventHandler IndexesChanged;

        /// <summary>
        /// Reloads the values for the new index combination before notifying subscribers, so
        /// IndexesChanged handlers see editors that are already refreshed.
        /// </summary>
        private void OnIndexesChanged(EventArgs e)
        {
            MessageHandler.DebugEntry();

            RefreshData();

            if (IndexesChanged != null)
            {
                IndexesChanged(this, e);
            }

            MessageHandler.DebugExit();
        }

        public event EventHandler ValueChanged;

        /// <summary>
        /// Raised only after a successful SetValue, including deletes, which write an empty value
        /// text.
        /// </summary>
        private void OnValueChanged(EventArgs e)
        {
            MessageHandler.DebugEntry();

            if (ValueChanged != null)
            {
                ValueChanged(this, e);
            }

            MessageHandler.DebugExit();
        }

        [System.ComponentModel.DesignerSerializationVisibility(
            System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [System.ComponentModel.Browsable(false)]
        public NodeData NodeData
        {
            // Order matters here. The old index and value editors are disposed and
            // mActiveValueEditor is cleared before the new node is stored. Then the index editors
            // are built and size the upper split panel, the value editor is added, the index
            // defaults are copied into mIndexes, and only then do ShowEditor and RefreshData run.
            // Assigning null leaves only the prompt label.
            set
            {
                MessageHandler.DebugEntry();

                // Set stays disabled until Add or Inherit starts a value, because ShowEditor
                // treats an enabled Set as a sign of new, unsaved values.
                this.buttonSet.Enabled = false;
                this.labelOid.Text = string.Empty;
                this.textBoxDescription.Clear();

                // Index editors live in the upper split panel and value editors in
                // panelValueEditor; both are emptied so that no editor of the previous node
                // remains.
                DisposeEditors(splitContainerEditor.Panel1);
                panelValueEditor.SuspendLayout();
                DisposeEditors(panelValueEditor);
                panelValueEditor.ResumeLayout();

                mActiveValueEditor = null;

                mNodeData = value;

                if (mNodeData == null)
                {
                    labelValueName.Text = "Select a key from the list";
                }
                else
                {
                    Metadata md = mNodeData.Metadata;

                    MetadataHelpers.Dump(md);

                    // Shows the PSID in decimal and as four hex digits. For example, a Psid of 300
                    // gives "300 (0x012C) : " followed by the display name.
                    this.labelValueName.Text =
                        string.Format(CultureInfo.InvariantCulture, "{0} (0x{0:X4}) : {1}",
                                      md.Psid, MetadataHelpers.DisplayName(md));

                    // One slot per table index. A key without indexes gets an empty array, so the
                    // loops over mIndexes do nothing.
                    mIndexes = new int[md.NumIndexes];

                    if (md.NumIndexes > 0)
                    {
                        // CreateIndexEditors returns the height of the tallest index editor;
                        // adding the split container's vertical margin makes the upper panel fit
                        // one row of index editors.
                        this.splitContainerEditor.SplitterDistance =
                            this.CreateIndexEditors() +
                            this.splitContainerEditor.Margin.Vertical;

                        this.splitContainerEditor.Panel1Collapsed = false; // show it
                    }
                    else
                    {
                        this.splitContainerEditor.Panel1Collapsed = true; // hide it
                    }

                    if (!string.IsNullOrEmpty(md.Oid))
                    {
                        this.labelOid.Text = md.Oid;
                    }

                    if (!string.IsNullOrEmpty(md.Description))
                    {
                        this.textBoxDescription.Text =
                            md.Description.Replace("\n", Environment.NewLine);
                    }

                    // Exactly one value editor exists at this point; RefreshData adds more when a
                    // stored array needs them.
                    mIsEditTypeKnown = this.AddValueEditor();

                    if (md.NumIndexes > 0)
                    {
                        // Set the initial index values
                        foreach (IndexEditorBase ie in
                                 this.splitContainerEditor.Panel1.Controls)
                        {
                            // Each index editor starts at its default, and that value is stored at
                            // the editor's child index in Panel1. Child indexes follow the order
                            // in which CreateIndexEditors added the editors.
                            ie.Value = ie.DefaultValue;
                            int ind =
                                this.splitContainerEditor.Panel1.Controls.
                                    GetChildIndex(ie);
                            mIndexes[ind] = ie.Value;

                            // The handler is attached only after the default is set, so setting
                            // ie.Value above does not trigger one refresh per index editor.
                            ie.ValueChanged += 
                                new
                                EventHandler(indexEditor_IndexesChanged);
                        }

                        // One refresh for the complete default index set; this also raises
                        // IndexesChanged for listeners.
                        OnIndexesChanged(EventArgs.Empty);
                    }

                    panelButtons.Visible = true;
                }

                // Also runs for a null node, and then hides every panel.
                this.ShowEditor();
                this.RefreshData();

                MessageHandler.DebugExit();
            }
        }

        [System.ComponentModel.Browsable(false)]
        [System.ComponentModel.DesignerSerializationVisibility(
            System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        public Layer Layer
        {
            // Only an actual change of layer rebuilds the display. Set is disabled first so that
            // ShowEditor decides on whether the new layer holds the key, not on unsaved new values
            // from the old layer. Re-entering the active editor reapplies its highlight and the
            // button states.
            set
            {
                MessageHandler.DebugEntry();

                if (mLayer != value)
                {
                    this.buttonSet.Enabled = false;
                    mLayer = value;
                    this.ShowEditor();
                    this.RefreshData();

                    if (mActiveValueEditor != null)
                    {
                        this.valueEditor_Enter(mActiveValueEditor, EventArgs.Empty);
                    }
                }

                MessageHandler.DebugExit();
            }
        }

        [System.ComponentModel.Browsable(false)]
        [System.ComponentModel.DesignerSerializationVisibility(
            System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        public bool UseRawEditor
        {
            get
            {
                return mUseRawEditor;
            }

            // The switch is refused while no node is selected, or when the user chooses to keep an
            // edit in progress. In that case the flag is unchanged, so reading UseRawEditor back
            // gives the mode actually in use.
            set
            {
                MessageHandler.DebugEntry();

                if ((mNodeData != null) && this.ConfirmEditCompleted())
                {
                    mUseRawEditor = value;
                    this.ShowEditor();
                    this.RefreshData();
                    this.SetButtonEnables();
                }

                MessageHandler.DebugExit();
            }
        }


        /// <summary>
        /// Appends one editor, chosen by metadata type, to panelValueEditor and wires its Enter and
        /// ValueChanged events. For a metadata type other than Simple, Enum or Struct, nothing is
        /// added and false is returned; otherwise the result is the editor's IsEditTypeKnown. The
        /// count taken before adding serves as both a unique control name and the array element
        /// number: with two editors present, the new one is named ValueEditor2 and labelled Element
        /// [2].
        /// </summary>
        private bool AddValueEditor()
        {
            MessageHandler.DebugEntry();

            ValueEditorBase ve = null;
            bool retval = false;

            switch (mNodeData.Metadata.MetadataType)
            {
                case MetadataTypes.Simple:
                    ve = new ValueEditorSimple();
                    break;

                case MetadataTypes.Enum:
                    ve = new ValueEditorEnum();
                    break;

                case MetadataTypes.Struct:
                    ve = new ValueEditorStruct();
                    break;
            }

            if (ve != null)
            {
                int n = panelValueEditor.Controls.Count;

                ve.Name = string.Format(CultureInfo.InvariantCulture, "ValueEditor{0}", n);

                panelValueEditor.SuspendLayout();

                panelValueEditor.Controls.Add(ve);
                ve.Metadata = mNodeData.Metadata;
                ve.Size = ve.RequiredSize;
                ve.Enter += new EventHandler(this.valueEditor_Enter);
                ve.ValueChanged += new EventHandler(this.valueEditor_ValueChanged);
                ve.TabStop = true;

                if (mNodeData.Metadata.IsArray)
                {
                    ve.ValueName =
                        string.Format(CultureInfo.CurrentUICulture, "Element [{0}]", n);
                }

                retval = ve.IsEditTypeKnown;

                panelValueEditor.ResumeLayout();
            }

            MessageHandler.DebugExit(retval);

            return retval;
        }

        /// <summary>
        /// The Factory layer makes every key read-only whatever its access right. In every other
        /// layer a key is read-only only when its metadata access right is ReadOnly.
        /// </summary>
        private bool IsReadOnly
        {
            get
            {
                MessageHandler.DebugEntry();

                bool ro = false;

                if (mLayer.Index == LayerIndex.Factory) // Factory is read-only
                {
                    ro = true;
                }
                else
                {
                    switch (mNodeData.Metadata.AccessRight)
                    {
                        // This access right is read-only
                        case AccessRights.ReadOnly:
                            ro = true;
                            break;

                        // All other access rights are writable
                        default:
                            break;
                    }
                }

                MessageHandler.DebugExit(ro);

                return ro;
            }
        }

        /// <summary>
        /// Builds a starting value named after the key. A ByteStream gets an empty array, and
        /// unsigned integers start at the metadata minimum. Signed integers start at zero, raised
        /// to the minimum when the minimum is above zero: Min 5 gives 5, Min -10 gives 0. All other
        /// simple types, as well as enums and structs, get HtfText's empty compound value.
        /// </summary>
        private KeyValuePair<string, object> MakeEmptyValue(Metadata aNodeMetadata)
        {
            KeyValuePair<string, object> emptyValue =
                new KeyValuePair<string, object>(aNodeMetadata.Name, null);

            bool makeSimple =
                (aNodeMetadata.MetadataType == MetadataTypes.Simple);

            if (makeSimple)
            {
                switch (aNodeMetadata.SimpleType)
                {
                    case SimpleElementTypes.ByteStream:
                        emptyValue = 
                            new KeyValuePair<string,object>(
                                aNodeMetadata.Name, new byte[0]);
                        break;

                    case SimpleElementTypes.UInt64:
                    case SimpleElementTypes.UInt32:
                    case SimpleElementTypes.UInt16:
                    case SimpleElementTypes.UInt8:
                        // For unsigned types, we cannot have a negative value

                        ulong initialUnsignedValue = (ulong) aNodeMetadata.Min;

                        emptyValue =
                            new KeyValuePair<string, object>(
                                aNodeMetadata.Name, initialUnsignedValue);
                        break;

                    case SimpleElementTypes.Int64:
                    case SimpleElementTypes.Int32:
                    case SimpleElementTypes.Int16:
                    case SimpleElementTypes.Int8:
                        // For signed types, the initial value must be zero or
                        // the minimum value, so that it is valid

                        long initialSignedValue = 0; 

                        if (initialSignedValue < aNodeMetadata.Min)
                        {
                            initialSignedValue = aNodeMetadata.Min;
                        }

                        emptyValue =
                            new KeyValuePair<string, object>(
                                aNodeMetadata.Name, initialSignedValue);
                        break;

                    default:
                        // Any other simple type falls through to the compound path below.
                        makeSimple = false;
                        break;
                }
            }

            if (!makeSimple)
            {
                // Use an empty compound value
                HtfText htf = new HtfText(aNodeMetadata);
                emptyValue = htf.Empty;
            }

            return emptyValue;
        }

        /// <summary>
        /// Loads the value for the current layer and indexes into whichever editor is visible. An
        /// unpopulated layer yields a null value, and then only editors that hold no value get the
        /// empty value, so values entered after Add are kept. For an array, the editors are added,
        /// filled and trimmed to the stored length, keeping at least one. The method ends by
        /// re-entering the active editor and updating the buttons.
        /// </summary>
        private void RefreshData()
        {
            MessageHandler.DebugEntry();

            if (mNodeData != null)
            {
                KeyValuePair<string, object> values =
                    new KeyValuePair<string, object>(mNodeData.Metadata.Name, null);

                // GetValues is asked only when the layer holds the key; otherwise values keeps the
                // key name with a null value.
                if (mNodeData.IsLayerPopulated(mLayer.Index))
                {
                    mNodeData.GetValues(mLayer.Index, mIndexes, out values);
                }

                if (this.panelRawEditor.Visible)
                {
                    // suppress TextChanged event
                    this.textBoxRaw.TextChanged -=
                        new EventHandler(this.textBoxRaw_TextChanged);

                    this.textBoxRaw.Text =
                        mNodeData.GetHtfText(values,
                                             HtfText.CommentStyles.FieldNames |
                                             HtfText.CommentStyles.ValueRange);

                    this.textBoxRaw.TextChanged +=
                        new EventHandler(this.textBoxRaw_TextChanged);
                }

                if (values.Value == null)
                {
                    KeyValuePair<string, object> emptyValue =
                        this.MakeEmptyValue(mNodeData.Metadata);

                    foreach (ValueEditorBase ve in panelValueEditor.Controls)
                    {
                        if (ve.Value.Value == null)
                        {
                            ve.Value = emptyValue;
                        }
                    }
                }
                else
                {
                    // Editors are added or removed until they match the stored array length, so
                    // no element of another index or layer is left to be set. One editor always
                    // stays, and gets an empty value when no element is stored.
                    if (mNodeData.Metadata.IsArray)
                    {
                        // For an array, the value holds one KeyValuePair per element, boxed in an
                        // object array.
                        object[] elements = (object[]) values.Value;

                        panelValueEditor.SuspendLayout();

                        // Starts from the current editor count, so only the shortfall is added:
                        // one editor and three stored elements means two are added.
                        for (int ii = panelValueEditor.Controls.Count;
                             ii < elements.Length;
                             ii++)
                        {
                            this.AddValueEditor();
                        }

                        panelValueEditor.ResumeLayout();

                        for (int ii = 0; ii < elements.Length; ii++)
                        {
                            ValueEditorBase ve =
                                panelValueEditor.Controls[ii] as ValueEditorBase;

                            ve.Value = (KeyValuePair<string, object>) (elements[ii]);
                            ve.Refresh();
                        }

                        // Repeatedly disposes the editor at position elements.Length, because each
                        // Dispose removes that editor and shifts the next one down. Five editors
                        // and two elements removes three; four editors and no elements leaves one.
                        while (panelValueEditor.Controls.Count > Math.Max(1, elements.Length))
                        {
                            Control extra = panelValueEditor.Controls[elements.Length];

                            // The active editor must never refer to a disposed control.
                            if (extra == mActiveValueEditor)
                            {
                                mActiveValueEditor = null;
                            }

                            extra.Dispose();
                        }

                        for (int ii = elements.Length; 
                             ii < panelValueEditor.Controls.Count; 
                             ii++)
                        {
                            ValueEditorBase ve =
                                panelValueEditor.Controls[ii] as ValueEditorBase;

                            ve.Value = this.MakeEmptyValue(mNodeData.Metadata);

                            ve.Refresh();
                        }
                    }
                    else
                    {
                        // A non-array key uses only the first editor; one is added if the panel
                        // was emptied by a key delete.
                        if (panelValueEditor.Controls.Count == 0)
                        {
                            this.AddValueEditor();
                        }

                        ValueEditorBase ve =
                            panelValueEditor.Controls[ 0] as ValueEditorBase;

                        ve.Value = values;
                        ve.Refresh();
                    }

                    // Selects the first editor when none is active. Entering it refreshes the
                    // highlight, its validation and the buttons.
                    if (panelValueEditor.Visible)
                    {
                        if (mActiveValueEditor == null)
                        {
                            mActiveValueEditor =
                                panelValueEditor.Controls[0] as ValueEditorBase;
                        }

                        this.valueEditor_Enter(mActiveValueEditor, EventArgs.Empty);
                    }
                }

                this.SetButtonEnables();
            }

            MessageHandler.DebugExit();
        }

        /// <summary>
        /// Disposes each editor in the panel; disposing an editor also takes it out of the panel.
        /// </summary>
        private static void DisposeEditors(Control panel)
        {
            while (panel.Controls.Count > 0)
            {
                panel.Controls[0].Dispose();
            }
        }

        /// <summary>
        /// Relabels every array element editor from its current child index. This is needed after
        /// an insert, delete or move changes the order.
        /// </summary>
        private void RenumberElements()
        {
            MessageHandler.DebugEntry();

            if (mNodeData.Metadata.IsArray)
            {
                for (int ii = 0; ii < panelValueEditor.Controls.Count; ii++)
                {
                    ValueEditorBase ve =
                        panelValueEditor.Controls[ii]
                                        as ValueEditorBase;

                    ve.ValueName =
                        string.Format(CultureInfo.CurrentUICulture,
                                      "Element [{0}]", ii);
                }
            }

            MessageHandler.DebugExit();
        }

        /// <summary>
        /// Returns true when nothing is dirty or the user agrees to discard. No is the default
        /// button, so pressing Enter keeps the edit and returns false. Discarding clears only the
        /// flag and does not reset the editors.
        /// </summary>
        public bool ConfirmEditCompleted()
        {
            MessageHandler.DebugEntry();

            bool ok = true;

            if (mIsDirty)
            {
                const string msg =
                    "Edit is still in progress. Discard changes?";

                if (MessageBox.Show(msg,
                                    AssemblyInfo.Title(),
                                    MessageBoxButtons.YesNo,
                                    MessageBoxIcon.Warning,
                                    MessageBoxDefaultButton.Button2)
                        == DialogResult.Yes)
                {
                    mIsDirty = false;
                }
                else
                {
                    ok = false;
                }
            }

            MessageHandler.DebugExit(ok);

            return ok;
        }

        /// <summary>
        /// Validates and writes whichever editor is visible. Every structured editor is validated
        /// and the errors are collected; if any editor fails, nothing is written and the errors go
        /// to MessageHandler, prefixed by the key's label and name. The raw editor's text is
        /// written without prior validation. With neither panel visible, the method returns true
        /// without writing. Any failure also shows the last framework error.
        /// </summary>
        private bool Save()
        {
            MessageHandler.DebugEntry();

            bool ok = true;

            if (panelValueEditor.Visible)
            {
                string errors = string.Empty;
                int ii = 0;

                // Element prefixes are added only when more than one editor is shown. For example,
                // errors of the second of three editors begin with "Element[1] ".
                bool isArray = (panelValueEditor.Controls.Count > 1);

                foreach (ValueEditorBase ve in panelValueEditor.Controls)
                {
                    ve.ValidateValue();
                    string validationErrors = ve.ValidationErrors;

                    if (!string.IsNullOrEmpty(validationErrors))
                    {
                        string index =
                            isArray ? "Element[" + ii.ToString() + "] " : "";

                        errors += index + ve.ValidationErrors;

                    }

                    ii++;
                }

                if (string.IsNullOrEmpty(errors))
                {
                    ok = this.SaveValues();
                }
                else
                {
                    if ((mNodeData != null) && (mNodeData.Metadata != null))
                    {
                        errors =
                            mNodeData.Metadata.Label + " (" +
                            mNodeData.Metadata.Name + ")\r" + errors;
                    }

                    MessageHandler.SetErrorMsg(0, errors);

                    ok = false;
                }
            }
            else if (panelRawEditor.Visible)
            {
                string textValue = textBoxRaw.Text;
                // Each line break in the raw text becomes HtfText's line continuation, a backslash
                // followed by a carriage return, before it is passed to SetValue. For example, "a"
                // CRLF "b" becomes "a\" CR "b".
                textValue = textValue.Replace(Environment.NewLine, "\\\r");

                ok = this.SaveValues(textValue);
            }
            else
            {
                ok = true; // Table index editor
            }

            if (!ok)
            {
                NodeData.ShowLastFrameworkError(
                    System.Reflection.MethodBase.GetCurrentMethod().Name,
                    "Could not SET value(s)");
            }

            MessageHandler.DebugExit(ok);

            return ok;
        }

        /// <summary>
        /// Collects the editor values in panel order, which is the array order after any moves and
        /// inserts; for a non-array key only the first editor counts. An empty list leaves
        /// theValues at its default with a null key, which the next overload writes as empty text,
        /// the same text that Delete writes.
        /// </summary>
        private bool SaveValues()
        {
            MessageHandler.DebugEntry();

            KeyValuePair<string, object> theValues = new KeyValuePair<string, object>();

            if (mNodeData.Metadata.IsArray)
            {
                List<object> data = new List<object>();

                for (int ii = 0; ii < panelValueEditor.Controls.Count; ii++)
                {
                    ValueEditorBase ve = panelValueEditor.Controls[ii]
                                        as ValueEditorBase;

                    data.Add((KeyValuePair<string, object>) ve.Value);
                }

                if (data.Count > 0)
                {
                    theValues =
                        new KeyValuePair<string, object>(mNodeData.Metadata.Name,
                                                         data.ToArray());
                }
            }
            else
            {
                ValueEditorBase ve = panelValueEditor.Controls[ 0] as ValueEditorBase;
                theValues = ve.Value;
            }

            bool ok = this.SaveValues(theValues);

            MessageHandler.DebugExit(ok);

            return ok;
        }

        /// <summary>
        /// Serializes to HtfText without comments. A pair with a null or empty key becomes an empty
        /// string instead of being serialized.
        /// </summary>
        private bool SaveValues(KeyValuePair<string, object> values)
        {
            MessageHandler.DebugEntry();

            string valueText = string.Empty;

            if (!string.IsNullOrEmpty(values.Key))
            {
                HtfText htfText = new HtfText(mNodeData.Metadata);
                valueText = htfText.Serialize(values, HtfText.CommentStyles.None);
            }

            bool ok = this.SaveValues(valueText);

            MessageHandler.DebugExit(ok);

            return ok;
        }

        /// <summary>
        /// Save, Inherit and both delete handlers write through here, sending valueText to the
        /// current layer's device, store and layer index at mIndexes. On success the dirty flag is
        /// cleared, the buttons are updated and ValueChanged is raised. On failure nothing here
        /// changes.
        /// </summary>
        private bool SaveValues(string valueText)
        {
            MessageHandler.DebugEntry();

            bool ok = mNodeData.SetValue(mLayer.DeviceId, mLayer.StoreId, mLayer.Index,
                                         mIndexes, valueText);
            if (ok)
            {
                mIsDirty = false;
                this.SetButtonEnables();
                this.OnValueChanged(EventArgs.Empty);
            }

            MessageHandler.DebugExit(ok);

            return ok;
        }

        /// <summary>
        /// Derives all button and read-only states from IsReadOnly, from whether the 'no values'
        /// label is shown and, for arrays, from the editor count and the active editor's position.
        /// Add and Inherit apply only while the layer has no value yet, shown by the label; Delete
        /// and Set apply only when it has one.
        /// </summary>
        private void SetButtonEnables()
        {
            MessageHandler.DebugEntry();

            // Searches for a layer to inherit from, starting one below the current layer. A result
            // of LayerIndex.Max disables Inherit.
            LayerIndex iiInherit = mNodeData.InheritedLayerIndex(
                                                (LayerIndex) (mLayer.Index - 1));
            int numValues = panelValueEditor.Controls.Count;

            bool ro = this.IsReadOnly;

            foreach (ValueEditorBase ve in panelValueEditor.Controls)
            {
                ve.ReadOnly = ro;
            }

            this.textBoxRaw.ReadOnly = ro;

            this.buttonAddKey.Enabled = !ro && this.labelAddValue.Visible;
            this.buttonInheritKey.Enabled =
                !ro &&
                this.labelAddValue.Visible &&
                (iiInherit != LayerIndex.Max);

            this.buttonDeleteKey.Enabled = !ro && !this.labelAddValue.Visible;
            this.buttonSet.Enabled = !ro && !this.labelAddValue.Visible;

            if (mNodeData.Metadata.IsArray)
            {
                if (ro)
                {
                    this.buttonAddValue.Enabled = false;
                    this.buttonDeleteValue.Enabled = false;
                    this.buttonMoveUp.Enabled = false;
                    this.buttonMoveDown.Enabled = false;
                    this.buttonInsertBefore.Enabled = false;
                    this.buttonInsertAfter.Enabled = false;
                }
                else
                {
                    // Both limits are raised to at least 1. With ArrayMaxLength 4 and four
                    // editors, Add Value is disabled. With ArrayMinLength 0 and one editor, Delete
                    // Value is still disabled, so the last element cannot be removed with this
                    // button.
                    int arrayLength =
                        Math.Max(1, mNodeData.Metadata.ArrayMaxLength);

                    this.buttonAddValue.Enabled =
                        (panelValueEditor.Controls.Count < arrayLength);

                    arrayLength =
                        Math.Max(1, mNodeData.Metadata.ArrayMinLength);

                    this.buttonDeleteValue.Enabled =
                        (panelValueEditor.Controls.Count > arrayLength);

                    if (mActiveValueEditor != null)
                    {
                        int iiIndex =
                            panelValueEditor.Controls.GetChildIndex(
                                mActiveValueEditor);

                        this.buttonMoveUp.Enabled = iiIndex > 0;
                        // Move Up is disabled on the first editor and Move Down on the last.
                        this.buttonMoveDown.Enabled = iiIndex < (numValues - 1);

                        // Inserting grows the array, so the insert buttons follow the Add Value
                        // limit.
                        this.buttonInsertBefore.Enabled = this.buttonAddValue.Enabled;
                        this.buttonInsertAfter.Enabled = this.buttonAddValue.Enabled;
                    }
                    else
                    {
                        this.buttonMoveUp.Enabled = false;
                        this.buttonMoveDown.Enabled = false;
                        this.buttonInsertBefore.Enabled = false;
                        this.buttonInsertAfter.Enabled = false;
                    }
                }
            }

            MessageHandler.DebugExit();
        }

        /// <summary>
        /// Array buttons are visible only for array keys shown in the structured editor. This
        /// method hides the insert and move buttons for every key, whatever SetButtonEnables
        /// decides about their enabled state.
        /// </summary>
        private void SetButtonVisibility()
        {
            MessageHandler.DebugEntry();

            if ((mNodeData != null) && (mNodeData.Metadata != null))
            {
                this.buttonAddKey.Visible = true;
                this.buttonInheritKey.Visible = true;
                this.buttonDeleteKey.Visible = true;

                bool array = mNodeData.Metadata.IsArray && panelValueEditor.Visible;

                this.buttonAddValue.Visible = array;
                this.buttonDeleteValue.Visible = array;
                this.buttonInsertBefore.Visible = false;
                this.buttonInsertAfter.Visible = false;
                this.buttonMoveUp.Visible = false;
                this.buttonMoveDown.Visible = false;
            }

            MessageHandler.DebugExit();
        }

        /// <summary>
        /// Chooses which of the three areas is visible. If the layer holds the key, or Add or
        /// Inherit has started a new value and so enabled Set, it shows the raw editor when
        /// requested or when the value type has no structured editor, and the structured editors
        /// otherwise. Otherwise it shows the 'no values' label, except for read-only keys, where
        /// the area stays blank.
        /// </summary>
        private void ShowEditor()
        {
            MessageHandler.DebugEntry();

            if (mNodeData == null)
            {
                panelButtons.Visible = false;
                panelValueEditor.Visible = false;
                panelRawEditor.Visible = false;
                labelAddValue.Visible = false;
            }
            else
            {
                panelButtons.Visible = true;

                // If local values are defined, or if at least one new empty value
                // has been added
                if (mNodeData.IsLayerPopulated(mLayer.Index) || this.buttonSet.Enabled)
                {
                    if (mUseRawEditor || !mIsEditTypeKnown)
                    {
                        panelRawEditor.Visible = true;
                        panelValueEditor.Visible = false;
                    }
                    else
                    {
                        panelValueEditor.Visible = true;
                        panelRawEditor.Visible = false;
                    }

                    labelAddValue.Visible = false;
                }
                else
                {
                    panelValueEditor.Visible = false;
                    panelRawEditor.Visible = false;

                    labelAddValue.Visible = !this.IsReadOnly;
                }
            }

            this.SetButtonVisibility();

            MessageHandler.DebugExit();
        }

        /// <summary>
        /// Validates the structured editors and, when the raw editor is visible, writes the raw
        /// text through SetValue, folding that result into the answer. The non-short-circuit &amp;=
        /// evaluates every editor, so each one shows its own validation state.
        /// </summary>
        private bool ValidateValues()
        {
            MessageHandler.DebugEntry();

            bool ok = true;

            if (panelValueEditor.Visible)
            {
                foreach (ValueEditorBase ve in panelValueEditor.Controls)
                {
                    ok &= ve.ValidateValue();
                }
            }

            if (panelRawEditor.Visible)
            {
                string textValue = textBoxRaw.Text;
                // Line breaks are converted to the same HtfText continuation that Save uses.
                textValue = textValue.Replace(Environment.NewLine, "\\\r");


                ok &=
                    mNodeData.SetValue(mLayer.DeviceId,
                                        mLayer.StoreId,
                                        mLayer.Index,
                                        mIndexes,
                                        textValue);
            }

            MessageHandler.DebugExit(ok);

            return ok;
        }

        /// <summary>
        /// Adds one editor per table index to Panel1, from left to right, each placed at the
        /// running total of the previous widths: widths 80 and 120 put three editors at 0, 80 and
        /// 200. Index types other than Enum and Int get no editor. Returns the tallest height so
        /// the caller can size the panel.
        /// </summary>
        private int CreateIndexEditors()
        {
            MessageHandler.DebugEntry();

            int maxHeight = 0;
            int left = 0;

            for (int ii = 0; ii < mNodeData.Metadata.NumIndexes; ii++)
            {
                IndexEditorBase ie = null;

                switch (mNodeData.Metadata.TableIndexes[ii].Type)
                {
                    case TableIndex.IndexTypeEnum.Enum:
                        ie = new IndexEditorEnum();
                        break;
                    case TableIndex.IndexTypeEnum.Int:
                        ie = new IndexEditorInt();
                        break;
                }

                if (ie != null)
                {
                    ie.Left = left;
                    ie.Name =
                        string.Format(CultureInfo.InvariantCulture, "{0}:Index_{1}",
                                      ie.GetType().Name, ii);

                    MessageHandler.DebugEnhancedFormat(CultureInfo.InvariantCulture,
                                               "Adding {0} to {1}", ie.Name, this.Name);
                    maxHeight = Math.Max(maxHeight, ie.Height);

                    // The editor joins the panel before BeginInit; its font and TableIndex are
                    // then applied between BeginInit and EndInit.
                    splitContainerEditor.Panel1.Controls.Add(ie);
                    ie.BeginInit();
                    ie.Font = new System.Drawing.Font("Courier New", 9F, FontStyle.Regular,
                                                      GraphicsUnit.Point);
                    ie.TableIndex = mNodeData.Metadata.TableIndexes[ii];
                    ie.EndInit();

                    left += ie.Width;
                }
            }

            MessageHandler.DebugExit(maxHeight);

            return maxHeight;
        }



#region UI Event Handlers
        /// <summary>
        /// Keeps the OID label right-aligned to the value panel's width; the handler below does the
        /// same when the whole control is resized.
        /// </summary>
        private void labelOid_Resize(object sender, EventArgs e)
        {
            this.labelOid.Left = this.panelValueEditor.Width - this.labelOid.Width;
        }

        private void KeyEditor_SizeChanged(object sender, EventArgs e)
        {
            this.labelOid.Left = this.panelValueEditor.Width - this.labelOid.Width;
        }

        /// <summary>
        /// Starts a new value for a layer that has none. Enabling Set before ShowEditor makes it
        /// show an editor panel even though the layer is unpopulated. The panel is then refilled
        /// with ArrayMinLength editors, at least one and exactly one for non-arrays; ArrayMinLength
        /// 3, for example, gives three editors. RefreshData fills them with empty values, and
        /// nothing is written until Set is clicked.
        /// </summary>
        private void buttonAddKey_Click(object sender, EventArgs e)
        {
            MessageHandler.DebugEntry();

            Cursor cursor = this.Cursor;
            this.Cursor = Cursors.WaitCursor;

            this.buttonAddKey.Enabled = false;
            this.buttonSet.Enabled = true;

            this.ShowEditor();

            panelValueEditor.SuspendLayout();
            panelValueEditor.Controls.Clear();

            mActiveValueEditor = null;

            int minValues = Math.Max(1, mNodeData.Metadata.IsArray
                                        ? mNodeData.Metadata.ArrayMinLength
                                        : 1);

            for (int ii = panelValueEditor.Controls.Count; ii < minValues; ii++)
            {
                this.AddValueEditor();
            }

            panelValueEditor.ResumeLayout();

            this.RefreshData();

            if (panelValueEditor.Visible == true)
            {
                this.valueEditor_Enter(panelValueEditor.Controls[ 0], e);
            }

            this.Cursor = cursor;

            MessageHandler.DebugExit();
        }

        /// <summary>
        /// Appends an element editor holding an empty value and makes it the active one. At
        /// ArrayMaxLength elements, a warning is shown instead. Insert Before and Insert After
        /// reuse this handler and rely on the new editor becoming mActiveValueEditor.
        /// </summary>
        private void buttonAddValue_Click(object sender, EventArgs e)
        {
            MessageHandler.DebugEntry();

            if (panelValueEditor.Controls.Count < mNodeData.Metadata.ArrayMaxLength)
            {
                Cursor cursor = this.Cursor;
                this.Cursor = Cursors.WaitCursor;

                this.AddValueEditor();

                ValueEditorBase ve =
                    panelValueEditor.Controls[ panelValueEditor.Controls.Count - 1]
                                    as ValueEditorBase;

                ve.Value = this.MakeEmptyValue(mNodeData.Metadata);


                this.valueEditor_Enter(ve, e);
                this.SetButtonEnables();

                this.Cursor = cursor;
            }
            else
            {
                string msg =
                    string.Format(CultureInfo.InvariantCulture,
                                  "Can't add value, maximum values ({0}) defined",
                                  mNodeData.Metadata.ArrayMaxLength);

                MessageBox.Show(msg,
                                AssemblyInfo.Title(),
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Warning);
            }

            MessageHandler.DebugExit();
        }

        /// <summary>
        /// Copies the value of the nearest lower layer that InheritedLayerIndex finds into the
        /// current layer, writing it at once through SaveValues, and then redisplays.
        /// SetButtonEnables enables this button only when such a layer exists.
        /// </summary>
        private void buttonInheritKey_Click(object sender, EventArgs e)
        {
            MessageHandler.DebugEntry();

            Cursor cursor = this.Cursor;
            this.Cursor = Cursors.WaitCursor;

            this.buttonInheritKey.Enabled = false;
            this.buttonSet.Enabled = true;

            LayerIndex layerIndex = mLayer.Index;
            LayerIndex iiInherit = mNodeData.InheritedLayerIndex(
                                                (LayerIndex) ((int) layerIndex - 1));


            KeyValuePair<string, object> values;
            mNodeData.GetValues(iiInherit, mIndexes, out values);
            this.SaveValues(values);

            this.ShowEditor();

            this.RefreshData();

            if (panelValueEditor.Visible == true)
            {
                this.valueEditor_Enter(panelValueEditor.Controls[ 0], e);
            }

            this.Cursor = cursor;

            MessageHandler.DebugExit();
        }

        /// <summary>
        /// Deleting writes an empty value text to the current layer. Confirmation is asked only
        /// when the layer holds stored data, so an unsaved Add is dropped without asking.
        /// </summary>
        private void buttonDeleteKey_Click(object sender, EventArgs e)
        {
            MessageHandler.DebugEntry();

            bool deleteOk = true;

            if (mNodeData.IsLayerPopulated(mLayer.Index))
            {
                string msg = string.Format(CultureInfo.InvariantCulture,
                                           "Delete key from layer '{0}'?",
                                           mLayer.Name);

                deleteOk =
                    (MessageBox.Show(msg,
                                    AssemblyInfo.Title(),
                                    MessageBoxButtons.YesNo,
                                    MessageBoxIcon.Warning,
                                    MessageBoxDefaultButton.Button2) == DialogResult.Yes);
            }

            if (deleteOk)
            {
                Cursor cursor = this.Cursor;
                this.Cursor = Cursors.WaitCursor;

                // The editors stay, with their values, when the framework refuses the delete.
                if (this.SaveValues(string.Empty))
                {
                    DisposeEditors(panelValueEditor);
                    mActiveValueEditor = null;

                    // With Set disabled, ShowEditor shows the editors again only if the layer
                    // still reports data.
                    this.buttonSet.Enabled = false;

                    this.ShowEditor();
                    this.SetButtonEnables();
                }
                else
                {
                    NodeData.ShowLastFrameworkError(
                        System.Reflection.MethodBase.GetCurrentMethod().Name,
                        "Could not DELETE value(s)");
                }

                this.Cursor = cursor;
            }

            MessageHandler.DebugExit();
        }

        /// <summary>
        /// Removes the active element editor after confirmation. If that was the last editor, the
        /// key is deleted from the layer by writing empty text. Otherwise the elements are
        /// renumbered and the editor now at the removed position, or the new last one, becomes
        /// active. In that case only the editors change; the stored value changes on Set.
        /// </summary>
        private void buttonDeleteValue_Click(object sender, EventArgs e)
        {
            MessageHandler.DebugEntry();

            if (panelValueEditor.Controls.Count > mNodeData.Metadata.ArrayMinLength)
            {
                string msg =
                    string.Format(CultureInfo.InvariantCulture,
                                  "Delete value from layer '{0}'?",
                                  mLayer.Name);

                if (MessageBox.Show(msg,
                                    AssemblyInfo.Title(),
                                    MessageBoxButtons.YesNo,
                                    MessageBoxIcon.Warning,
                                    MessageBoxDefaultButton.Button2) == DialogResult.Yes)
                {
                    Cursor cursor = this.Cursor;
                    this.Cursor = Cursors.WaitCursor;

                    int iiIndex =
                        panelValueEditor.Controls.GetChildIndex(mActiveValueEditor);

                    panelValueEditor.Controls.Remove(mActiveValueEditor);
                    mActiveValueEditor.Dispose();
                    mActiveValueEditor = null;

                    if (panelValueEditor.Controls.Count == 0)
                    {
                        this.SaveValues(string.Empty);
                        this.buttonSet.Enabled = false;
                        this.ShowEditor();
                        this.SetButtonEnables();
                    }
                    else
                    {
                        this.RenumberElements();

                        // Example: deleting the last of three editors, at index 2, leaves two, so
                        // index 1 is selected.
                        if (iiIndex == panelValueEditor.Controls.Count)
                        {
                            iiIndex--;
                        }

                        this.valueEditor_Enter(panelValueEditor.Controls[iiIndex], e);
                    }

                    this.Cursor = cursor;
                }
            }
            else
            {
                string msg =
                    string.Format(CultureInfo.InvariantCulture,
                                  "Can't delete value, minimum values ({0}) defined",
                                  mNodeData.Metadata.ArrayMinLength);

                MessageBox.Show(msg,
                                AssemblyInfo.Title(),
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Warning);
            }

            MessageHandler.DebugExit();
        }

        /// <summary>
        /// Records the active position, appends through Add Value, which makes the new editor
        /// active, then moves the new editor into the recorded position, pushing the old one down.
        /// Inserting before index 1 of three puts the new editor at 1 and the old one at 2.
        /// </summary>
        private void buttonInsertBefore_Click(object sender, EventArgs e)
        {
            MessageHandler.DebugEntry();

            int iiIndex =
                panelValueEditor.Controls.GetChildIndex(mActiveValueEditor);

            this.buttonAddValue_Click(sender, e);

            panelValueEditor.Controls.SetChildIndex(mActiveValueEditor, iiIndex);

            this.RenumberElements();

            MessageHandler.DebugExit();
        }

        /// <summary>
        /// Same as Insert Before, one position later: inserting after index 1 of three puts the new
        /// editor at 2 and moves the old element 2 to 3.
        /// </summary>
        private void buttonInsertAfter_Click(object sender, EventArgs e)
        {
            MessageHandler.DebugEntry();

            int iiIndex =
                panelValueEditor.Controls.GetChildIndex(mActiveValueEditor);

            iiIndex++;

            this.buttonAddValue_Click(sender, e);

            panelValueEditor.Controls.SetChildIndex(mActiveValueEditor, iiIndex);

            this.RenumberElements();

            MessageHandler.DebugExit();
        }

        /// <summary>
        /// SetChildIndex moves the active editor one place toward the start and shifts its
        /// neighbour down; SetButtonEnables disables this button at index 0.
        /// </summary>
        private void buttonMoveUp_Click(object sender, EventArgs e)
        {
            MessageHandler.DebugEntry();

            int iiIndex =
                panelValueEditor.Controls.GetChildIndex(mActiveValueEditor);

            iiIndex--;

            panelValueEditor.Controls.SetChildIndex(mActiveValueEditor, iiIndex);

            this.RenumberElements();
            this.SetButtonEnables();

            MessageHandler.DebugExit();
        }

        /// <summary>
        /// Moves the active editor one place toward the end; SetButtonEnables disables this button
        /// on the last editor.
        /// </summary>
        private void buttonMoveDown_Click(object sender, EventArgs e)
        {
            MessageHandler.DebugEntry();

            int iiIndex =
                panelValueEditor.Controls.GetChildIndex(mActiveValueEditor);

            iiIndex++;

            panelValueEditor.Controls.SetChildIndex(mActiveValueEditor, iiIndex);

            this.RenumberElements();
            this.SetButtonEnables();

            MessageHandler.DebugExit();
        }

        /// <summary>
        /// On failure, Save shows its own error messages.
        /// </summary>
        private void buttonSet_Click(object sender, EventArgs e)
        {
            MessageHandler.DebugEntry();

            this.Save();

            MessageHandler.DebugExit();
        }

        /// <summary>
        /// Reads every index editor back by position, so mIndexes reflects all indexes and not only
        /// the one that changed, then reloads the values for the new row.
        /// </summary>
        private void indexEditor_IndexesChanged(object sender, EventArgs e)
        {
            MessageHandler.DebugEntry();

            for (int ii = 0; ii < mIndexes.Length; ii++)
            {
                IndexEditorBase ie =
                    splitContainerEditor.Panel1.Controls[ii] as IndexEditorBase;

                mIndexes[ii] = ie.Value;
            }

            this.OnIndexesChanged(EventArgs.Empty);

            MessageHandler.DebugExit();
        }

        /// <summary>
        /// Makes the sender the active editor. Every editor is reset to the normal background and,
        /// for arrays only, the active one is darkened and scrolled into view. Other methods call
        /// this directly to reselect an editor after layout changes; it also reruns validation on
        /// the active editor and updates the buttons.
        /// </summary>
        private void valueEditor_Enter(object sender, EventArgs e)
        {
            MessageHandler.DebugEntry();

            foreach (ValueEditorBase ve in panelValueEditor.Controls)
            {
                ve.BackColor = System.Drawing.SystemColors.Control;
            }

            mActiveValueEditor = sender as ValueEditorBase;

            if (mNodeData.Metadata.IsArray && (mActiveValueEditor != null))
            {
                mActiveValueEditor.BackColor = System.Drawing.SystemColors.ControlDark;
                panelValueEditor.ScrollControlIntoView(mActiveValueEditor);
            }

            mActiveValueEditor.ValidateValue();

            this.SetButtonEnables();

            MessageHandler.DebugExit();
        }

        /// <summary>
        /// Any structured edit marks the key dirty and selects the edited editor.
        /// </summary>
        private void valueEditor_ValueChanged(object sender, EventArgs e)
        {
            MessageHandler.DebugEntry();

            mIsDirty = true;
            this.valueEditor_Enter(sender, e);

            MessageHandler.DebugExit();
        }

        /// <summary>
        /// RefreshData detaches this handler while it loads text, so only user edits reach it.
        /// </summary>
        private void textBoxRaw_TextChanged(object sender, EventArgs e)
        {
            MessageHandler.DebugEntry();

            mIsDirty = true;

            MessageHandler.DebugExit();
        }
#endregion


#region Override Control event handlers
        /// <summary>
        /// Copies the parent's colors and font and makes the name label a bold version of that
        /// font. The next three overrides keep these in step when the parent changes them.
        /// </summary>
        protected override void OnParentChanged(EventArgs e)
        {
            MessageHandler.DebugEntry();

            base.OnParentChanged(e);

            if (this.Parent != null)
            {
                this.BackColor = this.Parent.BackColor;
                this.ForeColor = this.Parent.ForeColor;
                this.Font = this.Parent.Font;
                labelValueName.Font = new Font(this.Parent.Font, FontStyle.Bold);
            }

            MessageHandler.DebugExit();
        }

        protected override void OnParentBackColorChanged(EventArgs e)
        {
            MessageHandler.DebugEntry();

            base.OnParentBackColorChanged(e);

            this.BackColor = this.Parent.BackColor;

            MessageHandler.DebugExit();
        }

        protected override void OnParentForeColorChanged(EventArgs e)
        {
            MessageHandler.DebugEntry();

            base.OnParentForeColorChanged(e);

            this.ForeColor = this.Parent.ForeColor;

            MessageHandler.DebugExit();
        }

        protected override void OnParentFontChanged(EventArgs e)
        {
            MessageHandler.DebugEntry();

            base.OnParentFontChanged(e);

            this.Font = this.Parent.Font;
            labelValueName.Font = new Font(this.Parent.Font, FontStyle.Bold);

            MessageHandler.DebugExit();
        }

        /// <summary>
        /// Docking both editor panels to Fill makes them occupy the same area, so ShowEditor's
        /// visibility switches show one at a time.
        /// </summary>
        protected override void OnLoad(EventArgs e)
        {
            MessageHandler.DebugEntry();

            base.OnLoad(e);

            panelValueEditor.Dock = DockStyle.Fill;
            panelRawEditor.Dock = DockStyle.Fill;

            MessageHandler.DebugExit();
        }
#endregion

#region Component Designer generated code
        /// <summary>
        /// Owns the tooltip and error provider, so Dispose releases them.
        /// </summary>
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.RichTextBox textBoxDescription;
        private System.Windows.Forms.FlowLayoutPanel panelValueEditor;
        private System.Windows.Forms.Label labelAddValue;
        private System.Windows.Forms.Label labelOid;
        private System.Windows.Forms.Button buttonAddKey;
        private System.Windows.Forms.Button buttonInsertBefore;
        private System.Windows.Forms.Button buttonInsertAfter;
        private System.Windows.Forms.Button buttonDeleteKey;
        private System.Windows.Forms.Button buttonMoveUp;
        private System.Windows.Forms.Button buttonMoveDown;
        private System.Windows.Forms.Label labelValueName;
        private System.Windows.Forms.TextBox textBoxRaw;
        private System.Windows.Forms.Button buttonSet;
        private System.Windows.Forms.SplitContainer splitContainerEditor;
        private System.Windows.Forms.ToolTip toolTip1;
        private System.Windows.Forms.Panel panelButtons;
        private System.Windows.Forms.SplitContainer splitContainer1;
        private System.Windows.Forms.Button buttonInheritKey;
        private System.Windows.Forms.Button buttonDeleteValue;
        private System.Windows.Forms.Panel panelRawEditor;
        private System.Windows.Forms.ErrorProvider errorProvider1;
        private System.Windows.Forms.Button buttonAddValue;

        /// <summary>
        /// Releases the component container's members; the base call then disposes the child
        /// controls.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }

            base.Dispose(disposing);
        }

        /// <summary>
        /// Lays out the key name and OID labels at the top, then the split editor area, with index
        /// editors above and the value area plus button panel below, and finally the read-only
        /// description box at the bottom.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.textBoxDescription = new System.Windows.Forms.RichTextBox();
            this.labelAddValue = new System.Windows.Forms.Label();
            this.panelValueEditor = new System.Windows.Forms.FlowLayoutPanel();
            this.buttonMoveDown = new System.Windows.Forms.Button();
            this.buttonMoveUp = new System.Windows.Forms.Button();
            this.buttonDeleteKey = new System.Windows.Forms.Button();
            this.buttonInsertAfter = new System.Windows.Forms.Button();
            this.buttonInsertBefore = new System.Windows.Forms.Button();
            this.buttonAddKey = new System.Windows.Forms.Button();
            this.labelOid = new System.Windows.Forms.Label();
            this.labelValueName = new System.Windows.Forms.Label();
            this.textBoxRaw = new System.Windows.Forms.TextBox();
            this.buttonSet = new System.Windows.Forms.Button();
            this.splitContainerEditor = new System.Windows.Forms.SplitContainer();
            this.splitContainer1 = new System.Windows.Forms.SplitContainer();
            this.panelRawEditor = new System.Windows.Forms.Panel();
            this.panelButtons = new System.Windows.Forms.Panel();
            this.buttonAddValue = new System.Windows.Forms.Button();
            this.buttonDeleteValue = new System.Windows.Forms.Button();
            this.buttonInheritKey = new System.Windows.Forms.Button();
            this.toolTip1 = new System.Windows.Forms.ToolTip(this.components);
            this.errorProvider1 = new System.Windows.Forms.ErrorProvider(this.components);
            this.splitContainerEditor.Panel2.SuspendLayout();
            this.splitContainerEditor.SuspendLayout();
            this.splitContainer1.Panel1.SuspendLayout();
            this.splitContainer1.Panel2.SuspendLayout();
            this.splitContainer1.SuspendLayout();
            this.panelRawEditor.SuspendLayout();
            this.panelButtons.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize) (this.errorProvider1)).BeginInit();
            this.SuspendLayout();
            // 
            // textBoxDescription
            // 
            this.textBoxDescription.Anchor = ((System.Windows.Forms.AnchorStyles) (((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.textBoxDescription.Font = new System.Drawing.Font("Courier New", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte) (0)));
            this.textBoxDescription.Location = new System.Drawing.Point(3, 405);
            this.textBoxDescription.Name = "textBoxDescription";
            this.textBoxDescription.ReadOnly = true;
            this.textBoxDescription.Size = new System.Drawing.Size(591, 141);
            this.textBoxDescription.TabIndex = 47;
            this.textBoxDescription.TabStop = false;
            this.textBoxDescription.Text = "textBoxDescription";
            this.textBoxDescription.WordWrap = false;
            // 
            // labelAddValue
            // 
            this.labelAddValue.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.labelAddValue.Location = new System.Drawing.Point(250, 103);
            this.labelAddValue.Margin = new System.Windows.Forms.Padding(3);
            this.labelAddValue.Name = "labelAddValue";
            this.labelAddValue.Size = new System.Drawing.Size(97, 53);
            this.labelAddValue.TabIndex = 45;
            this.labelAddValue.Text = "No values defined. Click 'Add' or 'Inherit'";
            this.labelAddValue.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            this.labelAddValue.Visible = false;
            // 
            // panelValueEditor
            // 
            this.panelValueEditor.Anchor = ((System.Windows.Forms.AnchorStyles) (((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)));
            this.panelValueEditor.AutoScroll = true;
            this.panelValueEditor.AutoScrollMargin = new System.Drawing.Size(0, 25);
            this.panelValueEditor.BackColor = System.Drawing.SystemColors.Control;
            this.panelValueEditor.Location = new System.Drawing.Point(3, 3);
            this.panelValueEditor.Name = "panelValueEditor";
            this.panelValueEditor.Size = new System.Drawing.Size(195, 252);
            this.panelValueEditor.TabIndex = 51;
            this.panelValueEditor.Visible = false;
            // 
            // buttonMoveDown
            // 
            this.buttonMoveDown.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.buttonMoveDown.Location = new System.Drawing.Point(438, 32);
            this.buttonMoveDown.Name = "buttonMoveDown";
            this.buttonMoveDown.Size = new System.Drawing.Size(85, 23);
            this.buttonMoveDown.TabIndex = 61;
            this.buttonMoveDown.Text = "Move Down";
            this.toolTip1.SetToolTip(this.buttonMoveDown, "Moves the selected value down (i.e. nearer to the end of the array)");
            this.buttonMoveDown.UseVisualStyleBackColor = true;
            this.buttonMoveDown.Visible = false;
            this.buttonMoveDown.Click += new System.EventHandler(this.buttonMoveDown_Click);
            // 
            // buttonMoveUp
            // 
            this.buttonMoveUp.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.buttonMoveUp.Location = new System.Drawing.Point(438, 3);
            this.buttonMoveUp.Name = "buttonMoveUp";
            this.buttonMoveUp.Size = new System.Drawing.Size(85, 23);
            this.buttonMoveUp.TabIndex = 60;
            this.buttonMoveUp.Text = "Move Up";
            this.toolTip1.SetToolTip(this.buttonMoveUp, "Moves the selected value up (i.e. nearer to the start of the array)");
            this.buttonMoveUp.UseVisualStyleBackColor = true;
            this.buttonMoveUp.Visible = false;
            this.buttonMoveUp.Click += new System.EventHandler(this.buttonMoveUp_Click);
            // 
            // buttonDeleteKey
            // 
            this.buttonDeleteKey.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.buttonDeleteKey.Enabled = false;
            this.buttonDeleteKey.Location = new System.Drawing.Point(347, 3);
            this.buttonDeleteKey.Name = "buttonDeleteKey";
            this.buttonDeleteKey.Size = new System.Drawing.Size(85, 23);
            this.buttonDeleteKey.TabIndex = 59;
            this.buttonDeleteKey.Text = "Delete";
            this.toolTip1.SetToolTip(this.buttonDeleteKey, "Delete the key");
            this.buttonDeleteKey.UseVisualStyleBackColor = true;
            this.buttonDeleteKey.Click += new System.EventHandler(this.buttonDeleteKey_Click);
            // 
            // buttonInsertAfter
            // 
            this.buttonInsertAfter.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.buttonInsertAfter.Enabled = false;
            this.buttonInsertAfter.Location = new System.Drawing.Point(74, 32);
            this.buttonInsertAfter.Name = "buttonInsertAfter";
            this.buttonInsertAfter.Size = new System.Drawing.Size(85, 23);
            this.buttonInsertAfter.TabIndex = 58;
            this.buttonInsertAfter.Text = "Insert After";
            this.toolTip1.SetToolTip(this.buttonInsertAfter, "Adds a new value after the selected value");
            this.buttonInsertAfter.UseVisualStyleBackColor = true;
            this.buttonInsertAfter.Visible = false;
            this.buttonInsertAfter.Click += new System.EventHandler(this.buttonInsertAfter_Click);
            // 
            // buttonInsertBefore
            // 
            this.buttonInsertBefore.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.buttonInsertBefore.Enabled = false;
            this.buttonInsertBefore.Location = new System.Drawing.Point(74, 3);
            this.buttonInsertBefore.Name = "buttonInsertBefore";
            this.buttonInsertBefore.Size = new System.Drawing.Size(85, 23);
            this.buttonInsertBefore.TabIndex = 57;
            this.buttonInsertBefore.Text = "Insert Before";
            this.toolTip1.SetToolTip(this.buttonInsertBefore, "Adds a new value before the selected value");
            this.buttonInsertBefore.UseVisualStyleBackColor = true;
            this.buttonInsertBefore.Visible = false;
            this.buttonInsertBefore.Click += new System.EventHandler(this.buttonInsertBefore_Click);
            // 
            // buttonAddKey
            // 
            this.buttonAddKey.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.buttonAddKey.Enabled = false;
            this.buttonAddKey.Location = new System.Drawing.Point(165, 3);
            this.buttonAddKey.Name = "buttonAddKey";
            this.buttonAddKey.Size = new System.Drawing.Size(85, 23);
            this.buttonAddKey.TabIndex = 56;
            this.buttonAddKey.Text = "Add";
            this.toolTip1.SetToolTip(this.buttonAddKey, "Add a new empty key");
            this.buttonAddKey.UseVisualStyleBackColor = true;
            this.buttonAddKey.Click += new System.EventHandler(this.buttonAddKey_Click);
            // 
            // labelOid
            // 
            this.labelOid.Anchor = ((System.Windows.Forms.AnchorStyles) ((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.labelOid.AutoSize = true;
            this.labelOid.Location = new System.Drawing.Point(544, 3);
            this.labelOid.Name = "labelOid";
            this.labelOid.Size = new System.Drawing.Size(45, 13);
            this.labelOid.TabIndex = 56;
            this.labelOid.Text = "labelOid";
            this.labelOid.Resize += new System.EventHandler(this.labelOid_Resize);
            // 
            // labelValueName
            // 
            this.labelValueName.AutoSize = true;
            this.labelValueName.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.5F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte) (0)));
            this.labelValueName.Location = new System.Drawing.Point(3, 3);
            this.labelValueName.Margin = new System.Windows.Forms.Padding(3);
            this.labelValueName.Name = "labelValueName";
            this.labelValueName.Size = new System.Drawing.Size(164, 15);
            this.labelValueName.TabIndex = 56;
            this.labelValueName.Text = "Select a key from the list";
            // 
            // textBoxRaw
            // 
            this.textBoxRaw.Anchor = ((System.Windows.Forms.AnchorStyles) ((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.textBoxRaw.Font = new System.Drawing.Font("Courier New", 11F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte) (0)));
            this.textBoxRaw.Location = new System.Drawing.Point(0, 0);
            this.textBoxRaw.Multiline = true;
            this.textBoxRaw.Name = "textBoxRaw";
            this.textBoxRaw.ScrollBars = System.Windows.Forms.ScrollBars.Both;
            this.textBoxRaw.Size = new System.Drawing.Size(170, 235);
            this.textBoxRaw.TabIndex = 0;
            this.toolTip1.SetToolTip(this.textBoxRaw, "Enter the key's value in HtfText format");
            this.textBoxRaw.TextChanged += new System.EventHandler(this.textBoxRaw_TextChanged);
            // 
            // buttonSet
            // 
            this.buttonSet.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.buttonSet.Enabled = false;
            this.buttonSet.Location = new System.Drawing.Point(256, 32);
            this.buttonSet.Name = "buttonSet";
            this.buttonSet.Size = new System.Drawing.Size(85, 23);
            this.buttonSet.TabIndex = 57;
            this.buttonSet.Text = "Set";
            this.toolTip1.SetToolTip(this.buttonSet, "Set the current values");
            this.buttonSet.UseVisualStyleBackColor = true;
            this.buttonSet.Click += new System.EventHandler(this.buttonSet_Click);
            // 
            // splitContainerEditor
            // 
            this.splitContainerEditor.Anchor = ((System.Windows.Forms.AnchorStyles) ((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.splitContainerEditor.FixedPanel = System.Windows.Forms.FixedPanel.Panel1;
            this.splitContainerEditor.IsSplitterFixed = true;
            this.splitContainerEditor.Location = new System.Drawing.Point(0, 24);
            this.splitContainerEditor.Name = "splitContainerEditor";
            this.splitContainerEditor.Orientation = System.Windows.Forms.Orientation.Horizontal;
            // 
            // splitContainerEditor.Panel2
            // 
            this.splitContainerEditor.Panel2.BackColor = System.Drawing.SystemColors.Control;
            this.splitContainerEditor.Panel2.Controls.Add(this.splitContainer1);
            this.splitContainerEditor.Size = new System.Drawing.Size(597, 375);
            this.splitContainerEditor.TabIndex = 58;
            // 
            // splitContainer1
            // 
            this.splitContainer1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.splitContainer1.FixedPanel = System.Windows.Forms.FixedPanel.Panel2;
            this.splitContainer1.IsSplitterFixed = true;
            this.splitContainer1.Location = new System.Drawing.Point(0, 0);
            this.splitContainer1.Name = "splitContainer1";
            this.splitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal;
            // 
            // splitContainer1.Panel1
            // 
            this.splitContainer1.Panel1.Controls.Add(this.panelRawEditor);
            this.splitContainer1.Panel1.Controls.Add(this.labelAddValue);
            this.splitContainer1.Panel1.Controls.Add(this.panelValueEditor);
            // 
            // splitContainer1.Panel2
            // 
            this.splitContainer1.Panel2.Controls.Add(this.panelButtons);
            this.splitContainer1.Size = new System.Drawing.Size(597, 321);
            this.splitContainer1.SplitterDistance = 258;
            this.splitContainer1.TabIndex = 64;
            // 
            // panelRawEditor
            // 
            this.panelRawEditor.AutoScroll = true;
            this.panelRawEditor.AutoScrollMargin = new System.Drawing.Size(0, 25);
            this.panelRawEditor.BackColor = System.Drawing.SystemColors.Control;
            this.panelRawEditor.Controls.Add(this.textBoxRaw);
            this.panelRawEditor.Location = new System.Drawing.Point(419, 3);
            this.panelRawEditor.Name = "panelRawEditor";
            this.panelRawEditor.Size = new System.Drawing.Size(175, 235);
            this.panelRawEditor.TabIndex = 52;
            this.panelRawEditor.Visible = false;
            // 
            // panelButtons
            // 
            this.panelButtons.BackColor = System.Drawing.SystemColors.Control;
            this.panelButtons.Controls.Add(this.buttonAddValue);
            this.panelButtons.Controls.Add(this.buttonSet);
            this.panelButtons.Controls.Add(this.buttonDeleteValue);
            this.panelButtons.Controls.Add(this.buttonInheritKey);
            this.panelButtons.Controls.Add(this.buttonMoveDown);
            this.panelButtons.Controls.Add(this.buttonMoveUp);
            this.panelButtons.Controls.Add(this.buttonDeleteKey);
            this.panelButtons.Controls.Add(this.buttonInsertAfter);
            this.panelButtons.Controls.Add(this.buttonInsertBefore);
            this.panelButtons.Controls.Add(this.buttonAddKey);
            this.panelButtons.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panelButtons.Location = new System.Drawing.Point(0, 0);
            this.panelButtons.Name = "panelButtons";
            this.panelButtons.Size = new System.Drawing.Size(597, 59);
            this.panelButtons.TabIndex = 63;
            // 
            // buttonAddValue
            // 
            this.buttonAddValue.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.buttonAddValue.Enabled = false;
            this.buttonAddValue.Location = new System.Drawing.Point(165, 32);
            this.buttonAddValue.Name = "buttonAddValue";
            this.buttonAddValue.Size = new System.Drawing.Size(85, 23);
            this.buttonAddValue.TabIndex = 64;
            this.buttonAddValue.Text = "Add Value";
            this.toolTip1.SetToolTip(this.buttonAddValue, "Add a new value at the end of the array");
            this.buttonAddValue.UseVisualStyleBackColor = true;
            this.buttonAddValue.Click += new System.EventHandler(this.buttonAddValue_Click);
            // 
            // buttonDeleteValue
            // 
            this.buttonDeleteValue.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.buttonDeleteValue.Enabled = false;
            this.buttonDeleteValue.Location = new System.Drawing.Point(347, 32);
            this.buttonDeleteValue.Name = "buttonDeleteValue";
            this.buttonDeleteValue.Size = new System.Drawing.Size(85, 23);
            this.buttonDeleteValue.TabIndex = 63;
            this.buttonDeleteValue.Text = "Delete Value";
            this.toolTip1.SetToolTip(this.buttonDeleteValue, "Delete the current value");
            this.buttonDeleteValue.UseVisualStyleBackColor = true;
            this.buttonDeleteValue.Click += new System.EventHandler(this.buttonDeleteValue_Click);
            // 
            // buttonInheritKey
            // 
            this.buttonInheritKey.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.buttonInheritKey.Enabled = false;
            this.buttonInheritKey.Location = new System.Drawing.Point(256, 3);
            this.buttonInheritKey.Name = "buttonInheritKey";
            this.buttonInheritKey.Size = new System.Drawing.Size(85, 23);
            this.buttonInheritKey.TabIndex = 62;
            this.buttonInheritKey.Text = "Inherit";
            this.toolTip1.SetToolTip(this.buttonInheritKey, "Inherit the values from the next lower populated layer");
            this.buttonInheritKey.UseVisualStyleBackColor = true;
            this.buttonInheritKey.Click += new System.EventHandler(this.buttonInheritKey_Click);
            // 
            // errorProvider1
            // 
            this.errorProvider1.ContainerControl = this;
            // 
            // KeyEditor
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            this.AutoValidate = System.Windows.Forms.AutoValidate.Disable;
            this.Controls.Add(this.splitContainerEditor);
            this.Controls.Add(this.labelValueName);
            this.Controls.Add(this.labelOid);
            this.Controls.Add(this.textBoxDescription);
            this.Name = "KeyEditor";
            this.Size = new System.Drawing.Size(597, 546);
            this.SizeChanged += new System.EventHandler(this.KeyEditor_SizeChanged);
            this.splitContainerEditor.Panel2.ResumeLayout(false);
            this.splitContainerEditor.ResumeLayout(false);
            this.splitContainer1.Panel1.ResumeLayout(false);
            this.splitContainer1.Panel2.ResumeLayout(false);
            this.splitContainer1.ResumeLayout(false);
            this.panelRawEditor.ResumeLayout(false);
            this.panelRawEditor.PerformLayout();
            this.panelButtons.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize) (this.errorProvider1)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
#endregion
    }
}
