using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Text;
using System.Windows.Forms;
using DevComponents.DotNetBar;
using TELDEDOR.Hyd.ConfigurationTools;
using TELDEDOR.HostTools.Common.Controls;
using TELDEDOR.HostTools.Common.EngineFrameworkClr;
using TELDEDOR.HostTools.Common.Util;

namespace TELDEDOR.HostTools.ConfigApp.Controls
{
    #region Layer data cached as strings
    /// <summary>
    /// Wraps one parameter (Psid) in one subsystem. Every query goes straight to the facade, so the
    /// results always reflect the framework's current state.
    /// </summary>
    public class NodeData
    {
        #region Private fields with public properties

        private readonly FrameworkFacade mFrameworkFacade;
        private readonly Subsystem mSubsystem;
        private readonly Metadata mMetadata;

        /// <summary>
        /// Area in which this parameter lives
        /// </summary>
        public Subsystem Subsystem
        {
            get { return mSubsystem; }
        }

        /// <summary>
        /// Descriptive information and values on this parameter
        /// </summary>
        public Metadata Metadata
        {
            get { return mMetadata; }
        }

        /// <summary>
        /// Finds the inherited layer index by finding the first populated layer starting at layerIndex.
        /// Implicitly can return 0 or 65535 for Default and Factory values, but explicitly won't
        /// simply return input <paramref name="layerIndex"/>.
        /// If there exists no inherited layer value or default value, return 65535.
        /// </summary>
        /// <param name="layerIndex">Value between Default (0) and Firmware (15) inclusive</param>
        /// <returns>Layer below <paramref name="layerIndex"/>.</returns>
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Contracts", "Ensures(Result<LayerIndex>() == LayerIndex.Invalid && this.IsLayerPopulated(0) || result == LayerIndex.Invalid && !this.IsLayerPopulated(0) || layerIndex < result && this.IsLayerPopulated((int)result) || !this.IsLayerPopulated((int)result))")]
        public LayerIndex InheritedLayerIndex(LayerIndex layerIndex)
        {
            MessageHandler.DebugEntry();

            // Invalid is the result when layerIndex is outside Default..Firmware, or when nothing
            // is found and there is no default.
            var retval = LayerIndex.Invalid;
            if (LayerIndex.Default <= layerIndex && layerIndex <= LayerIndex.Firmware)
            {
                // The search starts at layerIndex itself, so a populated layerIndex returns
                // itself. The loop stops at Default without calling HasValue there. For example,
                // with layers 3 and 7 populated, 9 gives 7, 7 gives 7, and 2 gives Default.
                for (retval = layerIndex; LayerIndex.Default < retval; retval--)
                {
                    if (mFrameworkFacade.HasValue(mSubsystem, mMetadata.Psid, (int)retval))
                    {
                        break;
                    }
                }

                // Reached when no layer above Default held a value, or when layerIndex was Default
                // itself. The default is tested with HasDefault here.
                if (retval == LayerIndex.Default && !mFrameworkFacade.HasDefault(mSubsystem, mMetadata.Psid))
                {
                    retval = LayerIndex.Invalid;
                }
            }

            MessageHandler.DebugExit(retval);
            return retval;
        }

        /// <summary>
        /// This is not helpful when a node is new from a previously saved XML file,
        /// but not present in the framework.
        /// </summary>
        public BitVector32 PopulatedLayers
        {
            get
            {
                MessageHandler.DebugEntry();

                var retval = new BitVector32();
                // Each layer number n sets mask 1 << n. For example, Default (0) and layer 3
                // populated give Data 9. Shift counts wrap at 32, so layers must stay below 32.
                for (var index = LayerIndex.Default; index <= LayerIndex.Firmware; ++index)
                {
                    // if in framework, set the bit for this layer.
                    if (this.IsLayerPopulated(index))
                    {
                        retval[1 << (int)index] = true;
                    }
                }

                MessageHandler.DebugExit(retval);
                return retval;
            }
        }

        #endregion         // Private fields with public properties

        #region Public static methods
        /// <summary>
        /// Show the error that the framework returned.  Does not take multi-line friendly except insofar
        /// as the InfoBox does.
        /// </summary>
        /// <param name="callingMethod">sender.GetType().FullName + " " + System.Reflection.MethodBase.GetCurrentMethod().Name</param>
        /// <param name="context">Who knows what this will look like</param>
        /// <seealso cref="ShowLastFrameworkError">Enhanced version</seealso>
        public static void ShowLastFrameworkError(string callingMethod, string context)
        {
            MessageHandler.DebugEntry();

            ShowLastFrameworkError(callingMethod, context, string.Empty);

            MessageHandler.DebugExit();
        }

        /// <summary>
        /// Show the error that the framework returned.  Does not take multi-line friendly except insofar
        /// as the InfoBox does.
        /// </summary>
        /// <param name="callingMethod">sender.GetType().FullName + " " + System.Reflection.MethodBase.GetCurrentMethod().Name</param>
        /// <param name="context">Who knows what this will look like</param>
        /// <param name="additionalText">This will be squeezed into an overly larger title bar</param>
        public static void ShowLastFrameworkError(string callingMethod, string context, string additionalText)
        {
            MessageHandler.DebugEntry();

            var errorText = MetadataHelpers.LastFrameworkError;

            var sb = new StringBuilder();
            sb.Append(errorText);
            if (!String.IsNullOrEmpty(additionalText))
            {
                // The pair of CRs becomes an empty line after the split below. For example, "A"
                // plus "B" becomes "A\r\rB", which splits to "A", "", "B".
                sb.Append("\r\r");
                sb.Append(additionalText);
            }

            var errorText2 = sb.ToString();
            MessageHandler.DebugEnhancedFormat("Error in {0}, {1}\r{2}", callingMethod, context, errorText2);

            var messageDialog = new MultilineErrorMessage
            {
                Text = AssemblyInfo.Title()
            };

            // Only '\r' splits lines. Trim drops blank first and last lines, but a "\r\n" in the
            // error text leaves a '\n' at the start of the next line.
            messageDialog.Show(context, errorText2.Trim().Split(new[] { '\r' }));

            MessageHandler.DebugExit();
        }
        #endregion

        #region Public member functions
        /// <summary>
        /// Retrieves all entries at or below specified value as in NvmManagerLayerGetStore (NVM_MANAGER) "For a given PSKEY,
        /// calculates where the value is stored for a given device/layer.  (Some layers may be derived from lower layers.)"
        /// Except that it finds the actual value pointed to at that location.
        /// </summary>
        /// <param name="layerIndex">Value between 0 (Default) & 15 (Firmware).</param>
        /// <param name="indexes">Table indexes - must have Length == 1 for standalone values</param>
        /// <param name="values">Empty/untouched if return value is false.
        /// Otherwise, store the stuff into a KeyValuePair.
        /// </param>
        /// <returns>false if no values exist, true if values were stored in <paramref name="values"/></returns>
        public bool GetValues(LayerIndex layerIndex, int[] indexes, out KeyValuePair<string, object> values)
        {
            MessageHandler.DebugEntry();

            // The out value is assigned on every path; when false is returned it stays default,
            // with a null key and a null value.
            values = new KeyValuePair<string, object>();
            var retval = false;

            var htfText = string.Empty;
            if (IsLayerPopulated(layerIndex))
            {
                // The Default layer has its own getter, which takes no layer number.
                if (layerIndex == LayerIndex.Default)
                {
                    htfText = mFrameworkFacade.GetDefault(mSubsystem, mMetadata.Psid, indexes);
                }
                else
                {
                    htfText = mFrameworkFacade.GetValue(mSubsystem, mMetadata.Psid, indexes, (int)layerIndex);
                }

                if (!string.IsNullOrEmpty(htfText))
                {
                    try
                    {
                        var nodeDeserializer = new HtfText(mMetadata);
                        retval = nodeDeserializer.Deserialize(htfText, out values);
                    }
                    catch (ArgumentException ae)
                    {
                        // A deserialization ArgumentException is only logged, and the method
                        // returns false.
                        MessageHandler.DebugBasic("Exception", ae);
                    }
                }
                else
                {
                    MessageHandler.DebugBasic("No values found");
                }
            }

            MessageHandler.DebugExit(retval);
            return retval;
        }

        /// <summary>
        /// Retrieves the HTF text representing a configuration value, trims surrounding whitespace,
        /// removes a leading line continuation and surrounding line-feeds, and turns the remaining
        /// line continuations into line breaks.
        /// </summary>
        /// <param name="values">Returned by a successful call to GetValues</param>
        /// <param name="commentStyle">Style of comments in the generated text</param>
        /// <returns>HTF text.</returns>
        /// <seealso cref="TELDEDOR.HostTools.ConfigApp.HtfText.CommentStyles">Enumeration of comment style</seealso>
        public string GetHtfText(KeyValuePair<string, object> values, HtfText.CommentStyles commentStyle)
        {
            MessageHandler.DebugEntry();

            var htfText = string.Empty;

            var nodeSerializer = new HtfText(mMetadata);
            htfText = nodeSerializer.Serialize(values, commentStyle);

            htfText = htfText.Trim();
            // Trim runs first so leading whitespace cannot hide the continuation. For example, "
            // \\\r\nA\\\rB\n" trims to "\\\r\nA\\\rB", loses "\\\r", then Trim('\n') gives
            // "A\\\rB", and Replace gives "A", a newline, then "B".
            if (htfText.StartsWith("\\\r", StringComparison.Ordinal))
            {
                htfText = htfText.Substring(2);
            }

            htfText = htfText.Trim('\n');
            htfText = htfText.Replace("\\\r", Environment.NewLine);

            MessageHandler.DebugExit(htfText);
            return htfText;
        }

        /// <summary>
        /// Whether a value exists at the given layer.
        /// </summary>
        /// <param name="layerIndex">Value between 0 (Default) & 15 (Firmware)</param>
        /// <returns>true if the layer holds a value</returns>
        public bool IsLayerPopulated(LayerIndex layerIndex)
        {
            MessageHandler.DebugEntry();

            var retval = false;
            // There is no range check here; any layer number other than Default goes to HasValue.
            if (layerIndex == LayerIndex.Default)
            {
                retval = mFrameworkFacade.HasDefault(mSubsystem, mMetadata.Psid);
            }
            else
            {
                retval = mFrameworkFacade.HasValue(mSubsystem, mMetadata.Psid, (int)layerIndex);
            }

            MessageHandler.DebugExit(retval);
            return retval;
        }

        /// <summary>
        /// Sets the value at the given layer.
        /// </summary>
        /// <param name="device">Target device: host or radio.</param>
        /// <param name="store">Store in which to place the value.</param>
        /// <param name="layerIndex"></param>
        /// <param name="indexes">an array of indexes matching those from the metadata (hopefully).</param>
        /// <param name="htfText">Surrounding whitespace may be removed, but must have at no surrounding command characters except as present in the header and footer tokens.
        /// Immediately within the surroudings, Header token, linebreak, and footer token (or reverse case variants), must</param>
        /// <returns>true if no obvious error</returns>
        public bool SetValue(int device, int store, LayerIndex layerIndex, int[] indexes, string htfText)
        {
            MessageHandler.DebugEntry();

            // The facade result is returned unchanged; layerIndex and indexes are not checked
            // here.
            var retval = mFrameworkFacade.SetValue(
                mSubsystem,
                mMetadata.Psid,
                indexes,
                device,
                store,
                (int)layerIndex,
                htfText);

            MessageHandler.DebugExit(retval);
            return retval;
        }
        #endregion         // Public member functions

        #region Constructors
        /// <summary>
        /// This is the only way to really create an instance of this object.
        /// </summary>
        /// <param name="frameworkFacade">Things from the framework that are part of my framework for simplification.</param>
        /// <param name="subsystem">Area in which this parameter lives</param>
        /// <param name="metadata">Descriptive information and values on this parameter</param>
        public NodeData(FrameworkFacade frameworkFacade, Subsystem subsystem, Metadata metadata)
        {
            MessageHandler.DebugEntry();
            // Stored without a null check, so a null facade fails only on the first query.
            mFrameworkFacade = frameworkFacade;
            mSubsystem = subsystem;
            mMetadata = metadata;
            MessageHandler.DebugExit();
        }

        /// <summary>
        /// Hidden standard constructor.
        /// </summary>
        private NodeData()
        {
        }
        #endregion         // Constructors
    }
    #endregion         // Layer data cached as strings
}
