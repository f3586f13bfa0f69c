/*
 * Edits a structure key's value, a dictionary that is changed in place. ParseMetadata first looks
 * for a StructEditorBase whose EditorFor matches the key's format. Without one, it flattens the
 * fields, depth first, into one element editor per number or enum field, and each editor keeps the
 * path of names to its slot. ShowValue fills empty fields, then passes the dictionary to the
 * structure editor or each field's value to its element editor. A user edit writes back through
 * the path and raises ValueChanged.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using TELDEDOR.Hyd.ConfigurationTools;

namespace TELDEDOR.HostTools.ConfigApp.Controls
{
    /// <summary>
    /// The value of a structure key, a dictionary of its field values by name, with a nested
    /// dictionary for each nested structure. The StructEditorBase whose EditorFor is the key's
    /// format edits it where there is one; otherwise each number or enum field gets an element
    /// editor, named by its path. A field left empty starts at its minimum or first enumerator.
    /// </summary>
    public class ValueEditorStruct : ValueEditorBase
    {
        /// <summary>The structure editors of their own, found once.</summary>
        private static readonly Type[] mStructEditorTypes = typeof(StructEditorBase).Assembly.GetTypes()
            .Where(t => t.IsSubclassOf(typeof(StructEditorBase)) && !t.IsAbstract).ToArray();

        private readonly List<KeyValuePair<string[], ElementEditorBase>> mElements = new List<KeyValuePair<string[], ElementEditorBase>>();
        private StructEditorBase mStructEditor;
        private bool mIsEditTypeKnown = true;

        public override Control EditControl
        {
            // With no structure editor and no element editors there is no edit control, so no
            // tooltip is set.
            get { return mStructEditor != null ? mStructEditor.EditControl : mElements.Count > 0 ? mElements[0].Value.EditControl : null; }
        }

        public override bool IsEditTypeKnown
        {
            get { return mIsEditTypeKnown; }
        }

        public override bool ReadOnly
        {
            set
            {
                if (mStructEditor != null)
                {
                    mStructEditor.IsReadOnly = value;
                }
                // Element editors have no read-only mode, so they are disabled instead.
                mElements.ForEach(e => e.Value.Enabled = !value);
            }
        }

        protected override void ParseMetadata()
        {
            foreach (Type lType in mStructEditorTypes)
            {
                // Every concrete structure editor type is created on each call. Only the first
                // whose EditorFor equals the format, ignoring case, is kept, and the others are
                // disposed at once.
                StructEditorBase lEditor = (StructEditorBase)Activator.CreateInstance(lType);
                if (mStructEditor == null && string.Equals(lEditor.EditorFor, mMetadata.Format, StringComparison.OrdinalIgnoreCase))
                {
                    mStructEditor = lEditor;
                    mStructEditor.Metadata = mMetadata;
                    mStructEditor.ValueChanged += delegate { OnValueChanged(); };
                    mFields.Controls.Add(mStructEditor);
                }
                else
                {
                    lEditor.Dispose();
                }
            }
            if (mStructEditor == null)
            {
                AddElements(mMetadata, new string[0]);
            }
        }

        private void AddElements(Metadata metadata, string[] path)
        {
            foreach (StructField lField in metadata.Details.StructFields)
            {
                // A field x inside a structure field pos gets the path ["pos", "x"] and the name
                // "pos.x".
                string[] lPath = path.Concat(new[] { lField.MetaData.Name }).ToArray();
                ElementEditorBase lEditor = null;
                if (lField.MetaData.MetadataType == MetadataTypes.Structure)
                {
                    AddElements(lField.MetaData, lPath);
                }
                else if (lField.MetaData.MetadataType == MetadataTypes.Enum)
                {
                    lEditor = new ElementEditorEnum();
                }
                else if (lField.MetaData.SimpleType != SimpleElementTypes.Unicodestring8)
                {
                    lEditor = new ElementEditorInt { FieldWidth = lField.ElemBitWidth };
                }
                else
                {
                    // A unicode string field gets no element editor, so IsEditTypeKnown turns
                    // false and the key is edited as text instead.
                    mIsEditTypeKnown = false;
                }
                if (lEditor != null)
                {
                    lEditor.ElementName = string.Join(".", lPath);
                    lEditor.Metadata = lField.MetaData;
                    lEditor.Size = new System.Drawing.Size(300, 26);
                    lEditor.ValueChanged += delegate
                    {
                        // This writes into the dictionary shared with mValue, so the value changes
                        // without being reassigned. The nested dictionaries along the path must
                        // already exist.
                        Fields(lPath)[lPath.Last()] = lEditor.Value;
                        OnValueChanged();
                    };
                    mFields.Controls.Add(lEditor);
                    mElements.Add(new KeyValuePair<string[], ElementEditorBase>(lPath, lEditor));
                }
            }
        }

        /// <summary>The dictionary that holds the field at the path.</summary>
        private Dictionary<string, object> Fields(string[] path)
        {
            Dictionary<string, object> lFields = (Dictionary<string, object>)mValue;
            // Every name but the last selects a nested dictionary: ["pos", "x"] returns
            // mValue["pos"], and a one-name path returns mValue itself.
            foreach (string lName in path.Take(path.Length - 1))
            {
                lFields = (Dictionary<string, object>)lFields[lName];
            }
            return lFields;
        }

        /// <summary>Gives each empty field of the value the first value its editor can hold.</summary>
        private static void FillEmpty(Metadata metadata, Dictionary<string, object> fields)
        {
            foreach (StructField lField in metadata.Details.StructFields)
            {
                Metadata lMetadata = lField.MetaData;
                object lValue;
                fields.TryGetValue(lMetadata.Name, out lValue);
                // A nested structure is filled only when its dictionary is present; a missing one
                // is not created.
                if (lValue is Dictionary<string, object>)
                {
                    FillEmpty(lMetadata, (Dictionary<string, object>)lValue);
                }
                else if (lValue == null && lMetadata.MetadataType == MetadataTypes.Enum && lMetadata.Details.Enums.Count > 0)
                {
                    // The first enumerator in the metadata's collection order becomes the value.
                    fields[lMetadata.Name] = lMetadata.Details.Enums.First().Value;
                }
                else if (lValue == null && lMetadata.MetadataType == MetadataTypes.Simple && lMetadata.SimpleType != SimpleElementTypes.Unicodestring8)
                {
                    // Types from Signed8 on start at Min but not below 0, so a Min of -10 gives 0
                    // and a Min of 5 gives 5. Other numbers start at Min as a ulong, and string
                    // fields stay empty.
                    fields[lMetadata.Name] = lMetadata.SimpleType >= SimpleElementTypes.Signed8 ? (object)Math.Max(0, lMetadata.Min) : (ulong)lMetadata.Min;
                }
            }
        }

        protected override void ShowValue()
        {
            Dictionary<string, object> lFields = mValue as Dictionary<string, object>;
            if (lFields == null)
            {
                // Anything that is not a dictionary, null included, leaves the controls as they
                // were.
                return;
            }
            // Filling comes first so that every number or enum editor gets a value. The filled
            // fields are stored in mValue itself.
            FillEmpty(mMetadata, lFields);
            if (mStructEditor != null)
            {
                mStructEditor.Value = mValue;
            }
            foreach (KeyValuePair<string[], ElementEditorBase> lElement in mElements)
            {
                // Each element editor's own mLoading keeps these assignments from raising
                // ValueChanged.
                lElement.Value.Value = Fields(lElement.Key)[lElement.Key.Last()];
            }
        }

        public override bool ValidateValue()
        {
            // Without a structure editor the value always passes. CheckValue clears the structure
            // editor's errors before refilling them.
            ValidationErrors = mStructEditor != null ? mStructEditor.CheckValue() : string.Empty;
            return ValidationErrors.Length == 0;
        }
    }
}
