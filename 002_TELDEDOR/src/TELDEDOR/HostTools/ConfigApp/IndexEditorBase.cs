/*
 * Provides the shared base for table-index editor controls. A subclass supplies the edit control
 * and parses the index metadata. This base shows the index name under that control, reports
 * validation messages through an error icon and works out the control's size. Assigning TableIndex
 * runs the sequence: reset ValidationErrors, let the subclass parse the metadata and add messages,
 * refresh the tool tip, show the messages, then set the label. Layout is redone even when the
 * index is null. The nested ConcreteIndexEditorBase is the concrete type that the attributes give
 * to the type description provider.
 */
namespace TELDEDOR.HostTools.ConfigApp
{
    using System;
    using System.ComponentModel;
    using System.Drawing;
    using System.Globalization;
    using System.Windows.Forms;

    using TELDEDOR.Hyd.ConfigurationTools;
    using TELDEDOR.HostTools.ConfigApp.Controls;
    using TELDEDOR.HostTools.Common.EngineFrameworkClr;
    using TELDEDOR.HostTools.Common.Controls;

    [TypeDescriptionProvider(typeof(GeneralConcreteClassProvider))]
    [ConcreteClass(typeof(IndexEditorBase.ConcreteIndexEditorBase))]
    abstract internal class IndexEditorBase : EditorBase
    {
        #region Private fields

        private TableIndex mTableIndex;
        /// <summary>
        /// Extra space added to the measured size in ResizeControls; it is Size.Empty until
        /// something sets it.
        /// </summary>
        private Size mAdditionalSpaceRequired;

        private System.ComponentModel.IContainer components;
        /// <summary>
        /// Created with components as its container, so Dispose releases it through that container.
        /// </summary>
        protected internal System.Windows.Forms.ErrorProvider errorProvider1;
        private System.Windows.Forms.Label LabelIndexName;
        
        #endregion         // Private fields

        /// <summary>
        /// For parsing various kinds of, er, metadata... and dealing with it appropriately in the implementing class.
        /// </summary>
        /// <param name="tableIndex">TableIndex retrieved from SingleParameterMetadata class, which retrieves it from HydService.</param>
        protected internal abstract void ParseMetadata(TableIndex tableIndex);

        #region Public and protected properties

        protected internal TableIndex TableIndex
        {
            set
            {
                MessageHandler.DebugEntry();

                this.mTableIndex = value;
                // A null index skips parsing, so the label and error icon keep whatever an earlier
                // index left.
                if (this.mTableIndex != null)
                {
                    // Cleared first because subclasses append their messages to it rather than
                    // replace it.
                    this.ValidationErrors = String.Empty;

                    this.ParseMetadata(this.mTableIndex);

                    this.SetToolTip();

                    // Empty errors clear the icon that an earlier table index left.
                    this.SetError(this.EditControl, this.ValidationErrors);

                    this.LabelIndexName.Text = this.mTableIndex.Name;
                }

                // Runs for null too, so the size always matches the current controls.
                this.TabStop = true;

                base.Size = this.ResizeControls();

                MessageHandler.DebugExit();
            }
        } 

        protected override Size AdditionalSpaceRequired
        {
            get { return this.mAdditionalSpaceRequired; }
            set
            {
                MessageHandler.DebugEntry();

                this.mAdditionalSpaceRequired = value;

                MessageHandler.DebugExit();
            }
        } 

        #endregion         // Public and protected properties

        #region Protected member functions

        protected internal void SetError(
            Control control,
            string text)
        {
            MessageHandler.DebugEntry();
            this.errorProvider1.SetError(control, text);
            // Placement and blink style are reapplied on every call, so each control shows its
            // error the same way.
            this.errorProvider1.SetIconAlignment(control, ErrorIconAlignment.TopRight);
            this.errorProvider1.BlinkStyle = ErrorBlinkStyle.NeverBlink;
            MessageHandler.DebugEnhanced(text);
            MessageHandler.DebugExit();
            return;
        }

        /// <summary>
        /// Call whenever the font changes on the widget
        /// </summary>
        /// <returns>Size required by the edit control and the index name label.</returns>
        protected override Size ResizeControls()
        {
            MessageHandler.DebugEntry();

            var retval = Size.Empty;

            // ConcreteIndexEditorBase returns a null EditControl, so for it the result is
            // Size.Empty and nothing is moved.
            if (this.EditControl != null && this.LabelIndexName != null)
            {
                // Suppose the edit control has a 6x6 margin size, is 47x20, and the label is 64x13
                // with a vertical margin of 6. Width is then 6 + max(67, 64) = 73 and height is 6
                // + 20 + 13 + 6 = 45, before AdditionalSpaceRequired is added.
                var newSize = this.EditControl.Margin.Size;

                newSize.Width += Math.Max(this.EditControl.Width + 20, this.LabelIndexName.Width);
                newSize.Height += this.EditControl.Height + this.LabelIndexName.Height + this.LabelIndexName.Margin.Vertical;

                // Places the label just under the edit control, separated by the label's vertical
                // margin.
                this.LabelIndexName.Top = this.EditControl.Top + this.EditControl.Height + this.LabelIndexName.Margin.Vertical;

                retval = newSize + this.AdditionalSpaceRequired;
                MessageHandler.DebugEnhancedFormat(CultureInfo.InvariantCulture, "minimumSize:{0}", retval);
            }

            MessageHandler.DebugExit(retval);
            return retval;
        }

        protected override void OnFontChanged(EventArgs e)
        {
            MessageHandler.DebugEntry();

            base.OnFontChanged(e);

            if (this.Parent != null)
            {
                // The label takes the parent's font rather than this control's, and keeps its own
                // font when there is no parent.
                this.LabelIndexName.Font = this.Parent.Font;
            }

            Size = this.ResizeControls();

            MessageHandler.DebugExit();
        } 
        #endregion         // Protected member functions

        #region Status fields
        /// <summary>
        /// Int32.MaxValue marks that no value has come from the edit control yet; subclasses
        /// compare against it before raising OnValueChanged.
        /// </summary>
        protected internal int mValue = Int32.MaxValue;

        protected internal abstract int DefaultValue { get; }

        protected internal abstract int Value { get; set; }
        #endregion         // Status fields

        #region Constructors
        public IndexEditorBase()
        {
            MessageHandler.DebugEntry();

            this.InitializeComponent();

            MessageHandler.DebugExit();
        }
        #endregion         // Constructors

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.LabelIndexName = new System.Windows.Forms.Label();
            this.errorProvider1 = new System.Windows.Forms.ErrorProvider(this.components);
            ((System.ComponentModel.ISupportInitialize)(this.errorProvider1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
            this.SuspendLayout();
            // 
            // LabelIndexName
            // 
            this.LabelIndexName.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.LabelIndexName.AutoSize = true;
            this.LabelIndexName.Location = new System.Drawing.Point(3, 24);
            this.LabelIndexName.Margin = new System.Windows.Forms.Padding(3);
            this.LabelIndexName.Name = "LabelIndexName";
            this.LabelIndexName.Size = new System.Drawing.Size(64, 13);
            this.LabelIndexName.TabIndex = 11;
            this.LabelIndexName.Text = "Index Name";
            // 
            // errorProvider1
            // 
            this.errorProvider1.ContainerControl = this;
            // 
            // IndexEditorBase
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            this.Controls.Add(this.LabelIndexName);
            this.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.ForeColor = System.Drawing.SystemColors.ControlText;
            this.errorProvider1.SetIconAlignment(this, System.Windows.Forms.ErrorIconAlignment.TopRight);
            this.Margin = new System.Windows.Forms.Padding(0);
            this.Name = "IndexEditorBase";
            this.Padding = new System.Windows.Forms.Padding(3, 3, 16, 3);
            this.Size = new System.Drawing.Size(100, 40);
            ((System.ComponentModel.ISupportInitialize)(this.errorProvider1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
        #endregion

        #region Concrete editor for metadata checks
        internal class ConcreteIndexEditorBase : IndexEditorBase
        {
            public override Control EditControl
            {
                get { return null; }
            }

            public override string AdditionalInformation
            {
                get { return String.Empty; }
            }

            protected internal override void ParseMetadata(TableIndex tableIndex)
            { }

            /// <summary>
            /// This type has no edit control and parses nothing, so only the base class's own
            /// behaviour runs.
            /// </summary>
            protected internal override int DefaultValue
            {
                get { return 0; }
            }

            protected internal override int Value
            {
                get { return mValue; }
                set { this.mValue = value; }
            }
        }
        #endregion         // Concrete editor for metadata checks
    }
}
