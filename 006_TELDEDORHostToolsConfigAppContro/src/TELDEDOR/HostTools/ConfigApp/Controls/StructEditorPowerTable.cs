/*
 * Edits one structured power-table value, held as nested string-keyed dictionaries: a "basic"
 * sub-struct, an "enhanced" sub-struct and a top-level "dBm" entry. ParseMetadata binds each child
 * editor to its struct field by position, SetValue unpacks the value into the controls, and
 * ActivateEditor attaches handlers that write each edit back into those same dictionaries and
 * raise OnValueChanged. The handlers use the dictionary fields that SetValue assigns, so a value
 * must be loaded before any control reports a change. Both inhibit check boxes share one flags
 * integer, kept in a BitVector32 so that toggling one bit keeps the others.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Collections.Specialized;

using TELDEDOR.HostTools.Common.EngineFrameworkClr;
using TELDEDOR.Hyd.ConfigurationTools;

namespace TELDEDOR.HostTools.ConfigApp.Controls
{
    /// <summary>
    /// Each field is addressed two ways: by position in the metadata's StructFields list, and by
    /// key name in the value dictionaries.
    /// </summary>
    public sealed class StructEditorPowerTable : StructEditorBase
    {
        // Constants.

        const int STRUCT_INDEX_BASIC = 0;
        /// <summary>
        /// Each index and name pair must refer to the same field, because ParseMetadata looks
        /// fields up by index while SetValue and the handlers look them up by name.
        /// </summary>
        const string STRUCT_NAME_BASIC = "basic";

        const int STRUCT_INDEX_ENHANCED = 1;
        const string STRUCT_NAME_ENHANCED = "enhanced";

        const int STRUCT_INDEX_DBM = 2;
        const string STRUCT_NAME_DBM = "dBm";


        // Basic and Enhanced sub-struct (Key names).

        // Basic sub-struct element indices.
        const int STRUCT_INDEX_BT_ANA_TX_LEVEL = 0;
        /// <summary>
        /// Indices 0 to 5 describe the field list that both sub-structs share. Basic binds only 0
        /// and 1 and has the rest zeroed in SetValue, while Enhanced binds 0, 1 and 4.
        /// </summary>
        const string STRUCT_NAME_BT_ANA_TX_LEVEL = "bt_ana_tx_lvl";

        const int STRUCT_INDEX_QPAC = 1;
        const string STRUCT_NAME_QPAC = "quad_polar_amp_const";

        // Enhanced sub-struct element indices.
        const int STRUCT_INDEX_IS_EDR = 2;
        const string STRUCT_NAME_IS_EDR = "is_edr";

        const int STRUCT_INDEX_PULSE_SHAPING = 3;
        const string STRUCT_NAME_PULSE_SHAPING = "pulse_shaping";

        const int STRUCT_INDEX_PRE_DISTORT = 4;
        const string STRUCT_NAME_PRE_DISTORT = "pre_distort";

        const int STRUCT_INDEX_FLAGS = 5;
        const string STRUCT_NAME_FLAGS = "flags";

        // Flag bitmasks.
        const int FLAG_BITMASK_INHIBIT_EDR = 1;
        /// <summary>
        /// Mask 1 is the inhibit-EDR bit and mask 2 is the inhibit-BR bit. Through BitVector32's
        /// mask indexer, a flags value of 3 reads as both set.
        /// </summary>
        const int FLAG_BITMASK_INHIBIT_BR = 1 << 1 ;


        // Private member variables.

        /// <summary>
        /// Designer variable.
        /// </summary>
        System.ComponentModel.IContainer components;

        TELDEDOR.HostTools.Common.Controls.VSeparator vSeparator1;
        ElementEditorEnum enumComboBasicAttenuation;
        ElementEditorInt  numberUpDownBasicQPAC;

        ElementEditorEnum enumComboEnhAttenuation;
        ElementEditorInt  numberUpDownEnhQPAC;
        CheckBox checkBoxEnhPulseShaping;
        ElementEditorInt  numberUpDownEnhPreDistort;
        CheckBox checkBoxEnhInhibitBR;
        CheckBox checkBoxEnhInhibitEDR;
        ElementEditorInt  numberUpDownTxdBm;

        Label label1;
        Label label2;
        Label label3;
        Label label4;
        Label label5;
        Label label6;
        Label label7;
        Label label8;
        Label label9;

        /// <summary>
        /// mStructValues is the loaded value itself, and the other two are the nested dictionaries
        /// read out of it. Writing through any of them changes that value directly, with no
        /// separate save step.
        /// </summary>
        Dictionary< String, Object > mStructValues;
        Dictionary< String, Object > mBasicValues;
        Dictionary< String, Object > mEnhancedValues;

        // Special "bit field" variable to help manipulate the BR and EDR tick boxes.
        BitVector32 mFlagBits = new BitVector32();


        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose( bool disposing )
        {
            // Only the designer container is released here; the child controls in Controls are
            // disposed by the base Control.
            if( disposing && (components != null) )
            {
                components.Dispose();
            }
            base.Dispose( disposing );
        }


        #region Component Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
        this.label1 = new System.Windows.Forms.Label();
        this.label2 = new System.Windows.Forms.Label();
        this.vSeparator1 = new TELDEDOR.HostTools.Common.Controls.VSeparator();
        this.checkBoxEnhPulseShaping = new System.Windows.Forms.CheckBox();
        this.checkBoxEnhInhibitEDR = new System.Windows.Forms.CheckBox();
        this.checkBoxEnhInhibitBR = new System.Windows.Forms.CheckBox();
        this.label5 = new System.Windows.Forms.Label();
        this.label4 = new System.Windows.Forms.Label();
        this.label3 = new System.Windows.Forms.Label();
        this.label9 = new System.Windows.Forms.Label();
        this.label8 = new System.Windows.Forms.Label();
        this.label7 = new System.Windows.Forms.Label();
        this.label6 = new System.Windows.Forms.Label();
        this.numberUpDownTxdBm = new ElementEditorInt();
        this.numberUpDownEnhQPAC = new ElementEditorInt();
        this.enumComboEnhAttenuation = new ElementEditorEnum();
        this.enumComboBasicAttenuation = new ElementEditorEnum();
        this.numberUpDownBasicQPAC = new ElementEditorInt();
        this.numberUpDownEnhPreDistort = new ElementEditorInt();
        ((System.ComponentModel.ISupportInitialize)(this.numberUpDownTxdBm)).BeginInit();
        ((System.ComponentModel.ISupportInitialize)(this.numberUpDownEnhQPAC)).BeginInit();
        ((System.ComponentModel.ISupportInitialize)(this.enumComboEnhAttenuation)).BeginInit();
        ((System.ComponentModel.ISupportInitialize)(this.enumComboBasicAttenuation)).BeginInit();
        ((System.ComponentModel.ISupportInitialize)(this.numberUpDownBasicQPAC)).BeginInit();
        ((System.ComponentModel.ISupportInitialize)(this.numberUpDownEnhPreDistort)).BeginInit();
        ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
        this.SuspendLayout();
        // 
        // label1
        // 
        this.label1.AutoSize = true;
        this.label1.Location = new System.Drawing.Point(3, 30);
        this.label1.Name = "label1";
        this.label1.Size = new System.Drawing.Size(33, 13);
        this.label1.TabIndex = 11;
        this.label1.Text = "Basic";
        // 
        // label2
        // 
        this.label2.AutoSize = true;
        this.label2.Location = new System.Drawing.Point(3, 64);
        this.label2.Name = "label2";
        this.label2.Size = new System.Drawing.Size(56, 13);
        this.label2.TabIndex = 12;
        this.label2.Text = "Enhanced";
        // 
        // vSeparator1
        // 
        this.vSeparator1.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
                    | System.Windows.Forms.AnchorStyles.Left)); 
        this.vSeparator1.Location = new System.Drawing.Point(488, -4);
        this.vSeparator1.Name = "vSeparator1";
        this.vSeparator1.Size = new System.Drawing.Size(8, 102);
        this.vSeparator1.TabIndex = 0;
        this.vSeparator1.Text = "vSeparator1";
        // 
        // checkBoxEnhPulseShaping
        // 
        this.checkBoxEnhPulseShaping.AutoSize = true;
        this.checkBoxEnhPulseShaping.Location = new System.Drawing.Point(266, 64);
        this.checkBoxEnhPulseShaping.Name = "checkBoxEnhPulseShaping";
        this.checkBoxEnhPulseShaping.Size = new System.Drawing.Size(15, 14);
        this.checkBoxEnhPulseShaping.TabIndex = 5;
        this.checkBoxEnhPulseShaping.UseVisualStyleBackColor = true;
        // 
        // checkBoxEnhInhibitEDR
        // 
        this.checkBoxEnhInhibitEDR.AutoSize = true;
        this.checkBoxEnhInhibitEDR.Location = new System.Drawing.Point(454, 64);
        this.checkBoxEnhInhibitEDR.Name = "checkBoxEnhInhibitEDR";
        this.checkBoxEnhInhibitEDR.Size = new System.Drawing.Size(15, 14);
        this.checkBoxEnhInhibitEDR.TabIndex = 8;
        this.checkBoxEnhInhibitEDR.UseVisualStyleBackColor = true;
        // 
        // checkBoxEnhInhibitBR
        // 
        this.checkBoxEnhInhibitBR.AutoSize = true;
        this.checkBoxEnhInhibitBR.Location = new System.Drawing.Point(407, 64);
        this.checkBoxEnhInhibitBR.Name = "checkBoxEnhInhibitBR";
        this.checkBoxEnhInhibitBR.Size = new System.Drawing.Size(15, 14);
        this.checkBoxEnhInhibitBR.TabIndex = 7;
        this.checkBoxEnhInhibitBR.UseVisualStyleBackColor = true;
        // 
        // label5
        // 
        this.label5.Location = new System.Drawing.Point(250, -4);
        this.label5.Name = "label5";
        this.label5.Size = new System.Drawing.Size(52, 35);
        this.label5.TabIndex = 16;
        this.label5.Text = "Pulse shaping";
        this.label5.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
        // 
        // label4
        // 
        this.label4.Location = new System.Drawing.Point(153, -4);
        this.label4.Name = "label4";
        this.label4.Size = new System.Drawing.Size(94, 35);
        this.label4.TabIndex = 15;
        this.label4.Text = "Quad polar amp const";
        this.label4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
        // 
        // label3
        // 
        this.label3.Location = new System.Drawing.Point(62, -4);
        this.label3.Name = "label3";
        this.label3.Size = new System.Drawing.Size(94, 35);
        this.label3.TabIndex = 13;
        this.label3.Text = "Attenuation";
        this.label3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
        // 
        // label9
        // 
        this.label9.Location = new System.Drawing.Point(523, -1);
        this.label9.Name = "label9";
        this.label9.Size = new System.Drawing.Size(39, 35);
        this.label9.TabIndex = 20;
        this.label9.Text = "Tx dBm";
        this.label9.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
        // 
        // label8
        // 
        this.label8.Location = new System.Drawing.Point(441, -4);
        this.label8.Name = "label8";
        this.label8.Size = new System.Drawing.Size(41, 35);
        this.label8.TabIndex = 19;
        this.label8.Text = "Inhibit EDR";
        this.label8.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
        // 
        // label7
        // 
        this.label7.Location = new System.Drawing.Point(394, -4);
        this.label7.Name = "label7";
        this.label7.Size = new System.Drawing.Size(41, 35);
        this.label7.TabIndex = 18;
        this.label7.Text = "Inhibit BR";
        this.label7.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
        // 
        // label6
        // 
        this.label6.Location = new System.Drawing.Point(310, -4);
        this.label6.Name = "label6";
        this.label6.Size = new System.Drawing.Size(67, 35);
        this.label6.TabIndex = 17;
        this.label6.Text = "Pre distort";
        this.label6.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
        // 
        // numberUpDownTxdBm
        // 
        this.numberUpDownTxdBm.BackColor = System.Drawing.SystemColors.Window;
        this.numberUpDownTxdBm.Cursor = System.Windows.Forms.Cursors.IBeam;
        this.numberUpDownTxdBm.ElementName = "";
        this.numberUpDownTxdBm.FieldWidth = -8;
        this.numberUpDownTxdBm.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
        this.numberUpDownTxdBm.ForeColor = System.Drawing.SystemColors.ControlText;
        this.numberUpDownTxdBm.Location = new System.Drawing.Point(499, 34);
        this.numberUpDownTxdBm.Margin = new System.Windows.Forms.Padding(0);
        this.numberUpDownTxdBm.Name = "numberUpDownTxdBm";
        this.numberUpDownTxdBm.Padding = new System.Windows.Forms.Padding(3, 3, 16, 3);
        this.numberUpDownTxdBm.Size = new System.Drawing.Size(107, 26);
        this.numberUpDownTxdBm.TabIndex = 10;
        this.numberUpDownTxdBm.Units = STRUCT_NAME_DBM;
        // 
        // numberUpDownEnhQPAC
        // 
        this.numberUpDownEnhQPAC.BackColor = System.Drawing.SystemColors.Window;
        this.numberUpDownEnhQPAC.Cursor = System.Windows.Forms.Cursors.IBeam;
        this.numberUpDownEnhQPAC.ElementName = "";
        this.numberUpDownEnhQPAC.FieldWidth = -16;
        this.numberUpDownEnhQPAC.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
        this.numberUpDownEnhQPAC.ForeColor = System.Drawing.SystemColors.ControlText;
        this.numberUpDownEnhQPAC.Location = new System.Drawing.Point(156, 58);
        this.numberUpDownEnhQPAC.Margin = new System.Windows.Forms.Padding(0);
        this.numberUpDownEnhQPAC.Name = "numberUpDownEnhQPAC";
        this.numberUpDownEnhQPAC.Padding = new System.Windows.Forms.Padding(3, 3, 16, 3);
        this.numberUpDownEnhQPAC.Size = new System.Drawing.Size(91, 26);
        this.numberUpDownEnhQPAC.TabIndex = 4;
        this.numberUpDownEnhQPAC.Units = "";
        // 
        // enumComboEnhAttenuation
        // 
        this.enumComboEnhAttenuation.BackColor = System.Drawing.SystemColors.Window;
        this.enumComboEnhAttenuation.Cursor = System.Windows.Forms.Cursors.IBeam;
        this.enumComboEnhAttenuation.ElementName = "";
        this.enumComboEnhAttenuation.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
        this.enumComboEnhAttenuation.ForeColor = System.Drawing.SystemColors.ControlText;
        this.enumComboEnhAttenuation.Location = new System.Drawing.Point(65, 58);
        this.enumComboEnhAttenuation.Margin = new System.Windows.Forms.Padding(0);
        this.enumComboEnhAttenuation.Name = "numberUpDownEnhAttenuation";
        this.enumComboEnhAttenuation.Padding = new System.Windows.Forms.Padding(3, 3, 16, 3);
        this.enumComboEnhAttenuation.Size = new System.Drawing.Size(91, 27);
        this.enumComboEnhAttenuation.TabIndex = 3;
        this.enumComboEnhAttenuation.Units = "";
        // 
        // enumComboBasicAttenuation
        // 
        this.enumComboBasicAttenuation.BackColor = System.Drawing.SystemColors.Window;
        this.enumComboBasicAttenuation.Cursor = System.Windows.Forms.Cursors.IBeam;
        this.enumComboBasicAttenuation.ElementName = "";
        this.enumComboBasicAttenuation.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
        this.enumComboBasicAttenuation.ForeColor = System.Drawing.SystemColors.ControlText;
        this.enumComboBasicAttenuation.Location = new System.Drawing.Point(65, 30);
        this.enumComboBasicAttenuation.Margin = new System.Windows.Forms.Padding(0);
        this.enumComboBasicAttenuation.Name = "numberUpDownBasicAttenuation";
        this.enumComboBasicAttenuation.Padding = new System.Windows.Forms.Padding(3, 3, 16, 3);
        this.enumComboBasicAttenuation.Size = new System.Drawing.Size(91, 27);
        this.enumComboBasicAttenuation.TabIndex = 1;
        this.enumComboBasicAttenuation.Units = "";
        // 
        // numberUpDownBasicQPAC
        // 
        this.numberUpDownBasicQPAC.BackColor = System.Drawing.SystemColors.Window;
        this.numberUpDownBasicQPAC.Cursor = System.Windows.Forms.Cursors.IBeam;
        this.numberUpDownBasicQPAC.ElementName = "";
        this.numberUpDownBasicQPAC.FieldWidth = -16;
        this.numberUpDownBasicQPAC.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
        this.numberUpDownBasicQPAC.ForeColor = System.Drawing.SystemColors.ControlText;
        this.numberUpDownBasicQPAC.Location = new System.Drawing.Point(156, 30);
        this.numberUpDownBasicQPAC.Margin = new System.Windows.Forms.Padding(0);
        this.numberUpDownBasicQPAC.Name = "numberUpDownBasicQPAC";
        this.numberUpDownBasicQPAC.Padding = new System.Windows.Forms.Padding(3, 3, 16, 3);
        this.numberUpDownBasicQPAC.Size = new System.Drawing.Size(91, 26);
        this.numberUpDownBasicQPAC.TabIndex = 2;
        this.numberUpDownBasicQPAC.Units = "";
        // 
        // numberUpDownEnhPreDistort
        // 
        this.numberUpDownEnhPreDistort.BackColor = System.Drawing.SystemColors.Window;
        this.numberUpDownEnhPreDistort.Cursor = System.Windows.Forms.Cursors.IBeam;
        this.numberUpDownEnhPreDistort.ElementName = "";
        this.numberUpDownEnhPreDistort.FieldWidth = -16;
        this.numberUpDownEnhPreDistort.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
        this.numberUpDownEnhPreDistort.ForeColor = System.Drawing.SystemColors.ControlText;
        this.numberUpDownEnhPreDistort.Location = new System.Drawing.Point(313, 58);
        this.numberUpDownEnhPreDistort.Margin = new System.Windows.Forms.Padding(0);
        this.numberUpDownEnhPreDistort.Name = "numberUpDownEnhPreDistort";
        this.numberUpDownEnhPreDistort.Padding = new System.Windows.Forms.Padding(3, 3, 16, 3);
        this.numberUpDownEnhPreDistort.Size = new System.Drawing.Size(91, 26);
        this.numberUpDownEnhPreDistort.TabIndex = 6;
        this.numberUpDownEnhPreDistort.Units = "";
        // 
        // StructEditorPowerTable
        // 
        this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
        this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
        this.BackColor = System.Drawing.SystemColors.Window;
        this.Controls.Add(this.label1);
        this.Controls.Add(this.enumComboBasicAttenuation);
        this.Controls.Add(this.numberUpDownEnhQPAC);
        this.Controls.Add(this.label3);
        this.Controls.Add(this.numberUpDownBasicQPAC);
        this.Controls.Add(this.label4);
        this.Controls.Add(this.enumComboEnhAttenuation);
        this.Controls.Add(this.label2);
        this.Controls.Add(this.label5);
        this.Controls.Add(this.label6);
        this.Controls.Add(this.numberUpDownTxdBm);
        this.Controls.Add(this.vSeparator1);
        this.Controls.Add(this.checkBoxEnhPulseShaping);
        this.Controls.Add(this.label7);
        this.Controls.Add(this.label9);
        this.Controls.Add(this.numberUpDownEnhPreDistort);
        this.Controls.Add(this.label8);
        this.Controls.Add(this.checkBoxEnhInhibitBR);
        this.Controls.Add(this.checkBoxEnhInhibitEDR);
        this.ElementName = "Power Table";
        this.Name = "StructEditorPowerTable";
        this.Padding = new System.Windows.Forms.Padding(3);
        this.Size = new System.Drawing.Size(599, 102);
        ((System.ComponentModel.ISupportInitialize)(this.numberUpDownTxdBm)).EndInit();
        ((System.ComponentModel.ISupportInitialize)(this.numberUpDownEnhQPAC)).EndInit();
        ((System.ComponentModel.ISupportInitialize)(this.enumComboEnhAttenuation)).EndInit();
        ((System.ComponentModel.ISupportInitialize)(this.enumComboBasicAttenuation)).EndInit();
        ((System.ComponentModel.ISupportInitialize)(this.numberUpDownBasicQPAC)).EndInit();
        ((System.ComponentModel.ISupportInitialize)(this.numberUpDownEnhPreDistort)).EndInit();
        ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
        this.ResumeLayout(false);
        this.PerformLayout();

        }

        #endregion Component Designer generated code


        // Public methods (including Properties, and Constructors).

        public StructEditorPowerTable()
        {
            // Only builds the controls. Handlers are attached later in ActivateEditor, so none of
            // the designer's initial values reach the handlers below.
            MessageHandler.DebugEntry();

            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();

            MessageHandler.DebugExit();
        }


        /// <summary>
        /// Each handler copies its control's value into the dictionary entry for its field and then
        /// calls OnValueChanged. The dictionary indexer adds the entry if it is missing and
        /// replaces it otherwise.
        /// </summary>
        void enumComboBasicAttenuation_ValueChanged(object sender, EventArgs e)
        {
            MessageHandler.DebugEntry();

            mBasicValues[STRUCT_NAME_BT_ANA_TX_LEVEL] = enumComboBasicAttenuation.Value;

            OnValueChanged();

            MessageHandler.DebugExit();
        }


        void numberUpDownBasicQPAC_ValueChanged(object sender, EventArgs e)
        {
            MessageHandler.DebugEntry();

            mBasicValues[STRUCT_NAME_QPAC] = numberUpDownBasicQPAC.Value;

            OnValueChanged();

            MessageHandler.DebugExit();
        }


        /// <summary>
        /// Uses the same key as the Basic attenuation, but writes into the enhanced dictionary.
        /// </summary>
        void enumComboEnhAttenuation_ValueChanged(object sender, EventArgs e)
        {
            MessageHandler.DebugEntry();

            mEnhancedValues[STRUCT_NAME_BT_ANA_TX_LEVEL] = enumComboEnhAttenuation.Value;

            OnValueChanged();

            MessageHandler.DebugExit();
        }


        void numberUpDownEnhQPAC_ValueChanged(object sender, EventArgs e)
        {
            MessageHandler.DebugEntry();

            mEnhancedValues[STRUCT_NAME_QPAC] = numberUpDownEnhQPAC.Value;

            OnValueChanged();

            MessageHandler.DebugExit();
        }


        /// <summary>
        /// Stores a bool. SetValue reads it back through Convert.ToInt64, which turns true into 1
        /// and false into 0.
        /// </summary>
        void checkBoxEnhPulseShaping_CheckedChanged(object sender, EventArgs e)
        {
            MessageHandler.DebugEntry();

            mEnhancedValues[STRUCT_NAME_PULSE_SHAPING] = checkBoxEnhPulseShaping.Checked;

            OnValueChanged();

            MessageHandler.DebugExit();
        }


        void numberUpDownEnhPreDistort_ValueChanged(object sender, EventArgs e)
        {
            MessageHandler.DebugEntry();

            mEnhancedValues[STRUCT_NAME_PRE_DISTORT] = numberUpDownEnhPreDistort.Value;

            OnValueChanged();

            MessageHandler.DebugExit();
        }


        void checkBoxEnhInhibitBR_CheckedChanged(object sender, EventArgs e)
        {
            MessageHandler.DebugEntry();

            // Only the BR bit of mFlagBits changes, then the whole word is stored. Example: flags
            // 3 with BR unticked becomes 3 with bit 2 cleared, which is 1, so EDR stays set.
            mFlagBits[FLAG_BITMASK_INHIBIT_BR] = checkBoxEnhInhibitBR.Checked;

            mEnhancedValues[STRUCT_NAME_FLAGS] = mFlagBits.Data;

            OnValueChanged();

            MessageHandler.DebugExit();
        }


        void checkBoxEnhInhibitEDR_CheckedChanged(object sender, EventArgs e)
        {
            MessageHandler.DebugEntry();

            // Example: flags 2 with EDR ticked becomes 2 with bit 1 set, which is 3.
            mFlagBits[FLAG_BITMASK_INHIBIT_EDR] = checkBoxEnhInhibitEDR.Checked;

            mEnhancedValues[STRUCT_NAME_FLAGS] = mFlagBits.Data;

            OnValueChanged();

            MessageHandler.DebugExit();
        }


        void numberUpDownTxdBm_ValueChanged(object sender, EventArgs e)
        {
            MessageHandler.DebugEntry();

            // dBm is kept in the top-level dictionary rather than in a sub-struct.
            mStructValues[STRUCT_NAME_DBM] = numberUpDownTxdBm.Value;

            OnValueChanged();

            MessageHandler.DebugExit();
        }


        // Public methods (including Properties, and Constructors) - overridden methods.

        public override string EditorFor
        {
            get
            {
                // Names the struct type that this editor handles.
                return "enhanced_power_setting";
            }
        }


        public override string AdditionalInformation
        {
            get
            {
                // No extra text is supplied.
                return String.Empty;
            }
        }


        public override Control EditControl
        {
            get
            {
                // The editor is its own edit control.
                return this;
            }
        }


        protected override Size EditControlInternalSize
        {
            get
            {
                // Reports an empty internal size.
                return Size.Empty;
            }
        }


        // Protected methods - overridden methods.

        protected override Boolean ParseMetadata( Metadata metadata )
        {
            // Only ties editors to metadata; no value is read or written here.
            MessageHandler.DebugEntry();

            //
            // Basic.
            //

            Dictionary< string, int > attenuationNames = new Dictionary< string, int >();
            // The same dictionary object goes to both attenuation fields, so both carry the names
            // Less for 0 and More for 4.
            attenuationNames.Add( "Less", 0 );
            attenuationNames.Add( "More", 4 );
            MetadataDetails metadataDetails = new MetadataDetails( "btAnaTxLevel" );
            metadataDetails.Enums = attenuationNames;

            // Sub-struct order follows STRUCT_INDEX_BASIC, STRUCT_INDEX_ENHANCED and
            // STRUCT_INDEX_DBM. Reordering the metadata would bind the editors to the wrong
            // fields.
            Metadata metadataBasic = metadata.Details.StructFields[ STRUCT_INDEX_BASIC ].MetaData;

            StructField structFieldBasicAttenuation = metadataBasic.Details.StructFields[ STRUCT_INDEX_BT_ANA_TX_LEVEL ];
            // The names are placed on the field's metadata before Metadata is assigned, so the
            // editor is bound to metadata that already has them.
            structFieldBasicAttenuation.MetaData.Details.Enums = attenuationNames;
            enumComboBasicAttenuation.Metadata = structFieldBasicAttenuation.MetaData;

            StructField structFieldBasicQPAC = metadataBasic.Details.StructFields[ STRUCT_INDEX_QPAC ];
            // The field's bit width replaces the designer's default of -16 before the metadata is
            // bound.
            numberUpDownBasicQPAC.FieldWidth = structFieldBasicQPAC.ElemBitWidth;
            numberUpDownBasicQPAC.Metadata = structFieldBasicQPAC.MetaData;

            //
            // Enhanced.
            //

            Metadata metadataEnhanced = metadata.Details.StructFields[ STRUCT_INDEX_ENHANCED ].MetaData;

            // This repeats index 0 of the Basic lookup, this time on the enhanced metadata.
            StructField structFieldEnhancedAttenuation = metadataEnhanced.Details.StructFields[ STRUCT_INDEX_BT_ANA_TX_LEVEL ];
            structFieldEnhancedAttenuation.MetaData.Details.Enums = attenuationNames;
            enumComboEnhAttenuation.Metadata = structFieldEnhancedAttenuation.MetaData;

            StructField structFieldEnhancedQPAC = metadataEnhanced.Details.StructFields[ STRUCT_INDEX_QPAC ];
            numberUpDownEnhQPAC.FieldWidth = structFieldEnhancedQPAC.ElemBitWidth;
            numberUpDownEnhQPAC.Metadata = structFieldEnhancedQPAC.MetaData;

            // STRUCT_INDEX_IS_EDR and STRUCT_INDEX_PULSE_SHAPING get no metadata: pulse shaping is
            // a plain CheckBox and is_edr is forced in SetValue.
            StructField structFieldEnhancedPreDistort = metadataEnhanced.Details.StructFields[ STRUCT_INDEX_PRE_DISTORT ];
            numberUpDownEnhPreDistort.FieldWidth = structFieldEnhancedPreDistort.ElemBitWidth;
            numberUpDownEnhPreDistort.Metadata = structFieldEnhancedPreDistort.MetaData;

            //
            // dBm.
            //

            StructField structFieldDbm = metadata.Details.StructFields[ STRUCT_INDEX_DBM ];
            // The dBm width is negated, unlike the widths of the sub-struct fields. An 8-bit field
            // gives -8, the same value the designer set by default.
            numberUpDownTxdBm.FieldWidth = -structFieldDbm.ElemBitWidth;
            numberUpDownTxdBm.Metadata = structFieldDbm.MetaData;

            MessageHandler.DebugExit( false );
            return false;
        }


        /// <summary>
        /// Attaches one handler per editable control. A second call would attach every handler
        /// again, so each edit would be written and reported twice.
        /// </summary>
        protected override Boolean ActivateEditor()
        {
            MessageHandler.DebugEntry();

            enumComboBasicAttenuation.ValueChanged += new EventHandler( enumComboBasicAttenuation_ValueChanged );

            numberUpDownBasicQPAC.ValueChanged += new EventHandler( numberUpDownBasicQPAC_ValueChanged );

            enumComboEnhAttenuation.ValueChanged += new EventHandler( enumComboEnhAttenuation_ValueChanged );

            numberUpDownEnhQPAC.ValueChanged += new EventHandler( numberUpDownEnhQPAC_ValueChanged );

            checkBoxEnhPulseShaping.CheckedChanged += new EventHandler( checkBoxEnhPulseShaping_CheckedChanged );

            numberUpDownEnhPreDistort.ValueChanged += new EventHandler( numberUpDownEnhPreDistort_ValueChanged );

            checkBoxEnhInhibitEDR.CheckedChanged += new EventHandler( checkBoxEnhInhibitEDR_CheckedChanged );

            checkBoxEnhInhibitBR.CheckedChanged += new EventHandler( checkBoxEnhInhibitBR_CheckedChanged );

            numberUpDownTxdBm.ValueChanged += new EventHandler( numberUpDownTxdBm_ValueChanged );

            MessageHandler.DebugExit( false );
            return false;
        }


        protected override Boolean ReadOnly
        {
            set
            {
                // Enables or disables all nine editing controls together; the labels and the
                // separator are left unchanged.
                Boolean canEdit = !value;
                enumComboBasicAttenuation.Enabled = canEdit;
                numberUpDownBasicQPAC.Enabled = canEdit;
                enumComboEnhAttenuation.Enabled = canEdit;
                numberUpDownEnhQPAC.Enabled = canEdit;
                checkBoxEnhPulseShaping.Enabled = canEdit;
                numberUpDownEnhPreDistort.Enabled = canEdit;
                checkBoxEnhInhibitBR.Enabled = canEdit;
                checkBoxEnhInhibitEDR.Enabled = canEdit;
                numberUpDownTxdBm.Enabled = canEdit;
            }
        }


        /// <summary>
        /// No check is made on the value.
        /// </summary>
        protected override Boolean ValidateValue()
        {
            MessageHandler.DebugEntry();

            MessageHandler.DebugExit( false );
            return false;
        }


        protected override Boolean SetValue()
        {
            MessageHandler.DebugEntry();

            // The value must be a Dictionary<String, Object> holding the basic, enhanced and dBm
            // keys. A missing key throws KeyNotFoundException, and a value of another type fails
            // the cast.
            mStructValues = ( Dictionary< String, Object > ) mValue;


            // Basic.

            mBasicValues = ( Dictionary< String, Object > ) mStructValues[ STRUCT_NAME_BASIC ];

            mEnhancedValues = ( Dictionary< String, Object > ) mStructValues[ STRUCT_NAME_ENHANCED ];

            // Values are passed to the editors as stored, with no conversion in this method.
            enumComboBasicAttenuation.Value = mBasicValues[ STRUCT_NAME_BT_ANA_TX_LEVEL ];

            numberUpDownBasicQPAC.Value = mBasicValues[ STRUCT_NAME_QPAC ];

            // These don't seem to be used on Basic, so may as well zero them.
            mBasicValues[ STRUCT_NAME_IS_EDR       ] = 0;
            // These entries are overwritten on every load, so any Basic values stored for these
            // fields are replaced by 0.
            mBasicValues[ STRUCT_NAME_PULSE_SHAPING] = 0;
            mBasicValues[ STRUCT_NAME_PRE_DISTORT  ] = 0;
            mBasicValues[ STRUCT_NAME_FLAGS        ] = 0;


            // Enhanced.

            enumComboEnhAttenuation.Value = mEnhancedValues[ STRUCT_NAME_BT_ANA_TX_LEVEL ];

            numberUpDownEnhQPAC.Value = mEnhancedValues[ STRUCT_NAME_QPAC ];


            // A null entry leaves the box indeterminate. Any non-zero number ticks it, so a stored
            // 4 reads as checked.
            if ( mEnhancedValues[ STRUCT_NAME_PULSE_SHAPING ] == null )
            {
                checkBoxEnhPulseShaping.CheckState = CheckState.Indeterminate;
            }
            else
            {
                checkBoxEnhPulseShaping.Checked = ( Convert.ToInt64( mEnhancedValues[ STRUCT_NAME_PULSE_SHAPING ] ) != 0 );
            }


            numberUpDownEnhPreDistort.Value = mEnhancedValues[ STRUCT_NAME_PRE_DISTORT ];


            // With no flags entry, both boxes show indeterminate and mFlagBits keeps its earlier
            // bits. The next tick of either box writes those earlier bits back.
            if ( mEnhancedValues[ STRUCT_NAME_FLAGS ] == null )
            {
                checkBoxEnhInhibitBR .CheckState = CheckState.Indeterminate;
                checkBoxEnhInhibitEDR.CheckState = CheckState.Indeterminate;
            }
            else
            {
                // The value is converted to Int64 and then cast to int, which keeps the low 32
                // bits. Example: 6 has bit 2 set and bit 1 clear, so Inhibit BR is ticked and
                // Inhibit EDR is not.
                mFlagBits = new BitVector32( ( int ) Convert.ToInt64( mEnhancedValues[ STRUCT_NAME_FLAGS ] ) );

                checkBoxEnhInhibitBR .Checked  = mFlagBits[ FLAG_BITMASK_INHIBIT_BR  ];
                checkBoxEnhInhibitEDR.Checked  = mFlagBits[ FLAG_BITMASK_INHIBIT_EDR ];
            }


            // This doesn't seem to be used anywhere, but according to the docs, it's
            // usage is "enhanced_power_setting: Is EDR setting used". It's set here
            // anyway. That means that stuffing the enhanced entry into the array
            // will work.
            mEnhancedValues[ STRUCT_NAME_IS_EDR ] = 1;


            // Transmit dBm.

            numberUpDownTxdBm.Value = mStructValues[ STRUCT_NAME_DBM ];


            MessageHandler.DebugExit( false );
            return false;
        }


        protected override void OnFontChanged( EventArgs e )
        {
            // Lets the base handle the change first, then restyles the labels and recalculates the
            // size.
            MessageHandler.DebugEntry();

            base.OnFontChanged( e );

            // Labels take the parent's font rather than this control's new one. Without a parent,
            // the labels keep their fonts but the size is still recalculated.
            if ( Parent != null )
            {
                foreach ( Control childControl in Controls )
                {
                    Label label = childControl as Label;
                    if ( label != null )
                    {
                        label.Font = Parent.Font;
                    }
                }
            }

            // The control's size is set to whatever the base class's ResizeControls returns.
            Size = ResizeControls();

            MessageHandler.DebugExit();
        }

    }
}
