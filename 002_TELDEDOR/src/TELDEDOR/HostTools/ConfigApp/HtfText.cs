/*
 * Converts one configuration key's value, described by a Metadata tree, to and from editable text,
 * and builds an empty placeholder value for it. Serialize starts at Element, which sends arrays to
 * ArrayElement and other values to SimpleElement or StructureElement. Those dispatch on metadata
 * type to the string, unsigned, signed, enum or structure handlers and recurse for nested data.
 * Deserialize first strips line comments and line continuations, then matches the key name or Psid
 * before the '=' and parses the value the same way, removing block comments as each element is
 * parsed. All serialization shares one static indent level that brace output raises and lowers.
 */
using System;
using System.Globalization;
using System.Collections.Generic;
using System.Text;

using TELDEDOR.HostTools.Common.EngineFrameworkClr;
using TELDEDOR.Hyd.ConfigurationTools;

namespace TELDEDOR.HostTools.ConfigApp
{
    /// <summary>
    /// Converts one configuration key between its value form and editable text. Values travel as
    /// KeyValuePair&lt;string, object&gt;, where the key is the metadata name. A failure can be
    /// carried as an Exception in the value slot rather than thrown, and then the returned bool
    /// is false, so callers must check it.
    /// </summary>
    public class HtfText
    {
        /// <summary>
        /// The key's metadata, which the constructor requires to be non-null with non-null Details.
        /// Every call builds a fresh element tree from it, so an HtfText instance holds no other
        /// state of its own.
        /// </summary>
        private readonly Metadata mMetadata;

        private const string openingBrace = "{";            // Structures, linked lists
        private const string closingBrace = "}";

        private const string openingParentheses = "(";      // Enums
        private const string closingParentheses = ")";

        private const string openingBracket = "[";          // Arrays, octet strings
        private const string closingBracket = "]";

        private const string openingComment = "/*";          // Comment
        private const string closingComment = "*/";

        private const string lineComment = "#";            // Line comment

        private const string comma = ",";                   // Object separator modifier

        private const string quote = "\"";

        /// <summary>
        /// Line comments end at this character, and Serialize ends its output with it. Deserialize
        /// trims leading and trailing CR and LF before parsing.
        /// </summary>
        private const string newLine = "\n";

        /// <summary>
        /// A backslash followed by a carriage return. LineContinuation writes it to spread long
        /// values over several lines, and RemoveLineContinuations deletes every occurrence before
        /// parsing, leaving the indent spaces after it for later trims to drop.
        /// </summary>
        private const string lineContinuation = "\\\r";

        private const string colon = ":";

        private const string space = " ";

        /// <summary>
        /// Separates the low and high bounds in value-range comments, as in 0x00..0xFF.
        /// </summary>
        private const string range = "..";

        /// <summary>
        /// Bit widths are measured against this. Masks and range limits shift a 64-bit value right
        /// by 64 minus the width, so width 8 gives 0xFF, and Unsigned64 and Signed64 default to
        /// this width.
        /// </summary>
        internal const int BiggestFieldWidthAllowed = 64;

        /// <summary>
        /// Splits the first comma-separated item off parserText. The first loop takes a leading
        /// brace group whole, counting nested braces, or just one character when the text does not
        /// start with a brace; the second loop then runs on to the next comma. For "{1, 2}, 3" the
        /// element is "{1, 2}" and parserText becomes ", 3", and the caller strips the comma. If
        /// the braces never balance, the whole text becomes the element.
        /// </summary>
        private static bool GetNextElement(Metadata metadata, ref string parserText, out string elementText)
        {
            MessageHandler.DebugEntry();

            MessageHandler.DebugEnhancedFormat(CultureInfo.InvariantCulture, "parserText:\n'{0}'", parserText);

            elementText = string.Empty;

            int indexDec = 0;
            // Leading spaces, including indent left by removed continuations, are trimmed so that
            // the first character decides whether a brace group is being read.
            parserText = parserText.Trim();
            int depth = 0;

            while (indexDec < parserText.Length)
            {
                string theChar = parserText[indexDec].ToString();

                if (string.Compare(theChar, HtfText.openingBrace, StringComparison.OrdinalIgnoreCase) == 0)
                {
                    depth++;
                }
                if (string.Compare(theChar, HtfText.closingBrace, StringComparison.OrdinalIgnoreCase) == 0)
                {
                    depth--;
                }

                indexDec++;

                // Depth returns to zero right after the matching closing brace, or after the very
                // first character when that is not an opening brace.
                if (depth == 0)
                {
                    break;
                }
            }

            // Commas inside a leading brace group were passed over by the first loop, so this
            // stops only at a separator outside it.
            while (indexDec < parserText.Length)
            {
                string theChar = parserText[indexDec].ToString();

                if (string.Compare(theChar, HtfText.comma, StringComparison.OrdinalIgnoreCase) == 0)
                {
                    break;
                }

                indexDec++;
            }

            // On empty text nothing is taken: elementText stays empty and the method returns
            // false.
            if (indexDec > 0)
            {
                elementText = parserText.Substring(0, indexDec).Trim();
                parserText = parserText.Substring(indexDec).Trim();
            }

            MessageHandler.DebugEnhancedFormat(CultureInfo.InvariantCulture, "parserText:\n'{0}'", parserText);
            MessageHandler.DebugEnhancedFormat(CultureInfo.InvariantCulture, "elementText:\n'{0}'", elementText);

            // The remainder is non-empty only when a comma was found, so true means another item
            // follows. For "3" the method yields "3" and returns false.
            bool retVal = (string.Compare(parserText, string.Empty, StringComparison.OrdinalIgnoreCase) != 0);

            MessageHandler.DebugExit(retVal);
            return retVal;
        }

        /// <summary>
        /// Deletes every block comment, from its opening slash-star to the first star-slash after
        /// it. Each search restarts at the start of the text because Replace removes every
        /// identical copy of the found comment at once, which shifts the indices. An opening marker
        /// with no closing one ends the loop and stays in the text. SimpleElement calls this on
        /// each element's text before choosing a handler.
        /// </summary>
        internal static void RemoveBlockComments(ref string parserText)
        {
            MessageHandler.DebugEntry();

            MessageHandler.DebugEnhancedFormat(CultureInfo.InvariantCulture, "parserText:\n'{0}'", parserText);

            for (int indexOpening = parserText.IndexOf(openingComment, 0, StringComparison.OrdinalIgnoreCase);
                indexOpening >= 0;
                indexOpening = parserText.IndexOf(openingComment, 0, StringComparison.OrdinalIgnoreCase))
            {
                // The closing marker is searched from the opening index, and its two characters
                // belong to the removed span, hence the + 2.
                int indexClosing = parserText.IndexOf(closingComment, indexOpening, StringComparison.OrdinalIgnoreCase);

                if (indexClosing >= 0)
                {
                    string comment = parserText.Substring(indexOpening, indexClosing - indexOpening + 2);

                    parserText = parserText.Replace(comment, string.Empty);
                }
                else
                {
                    // Left in the text, the unclosed comment fails the parse that follows.
                    MessageHandler.DebugBasicFormat(CultureInfo.InvariantCulture, "Mismatched comment in :\n'{0}'", parserText);
                    break;
                }
            }

            MessageHandler.DebugEnhancedFormat(CultureInfo.InvariantCulture, "parserText:\n'{0}'", parserText);

            MessageHandler.DebugExit();
        }

        /// <summary>
        /// Deletes each # comment together with its terminating newline (the + 1), so the next line
        /// joins the text in front of the comment. Like the block version, it rescans from the
        /// start after each Replace. The label line written by KeyID.Serialize is removed this way
        /// when such text is read back.
        /// </summary>
        private static void RemoveLineComments(ref string parserText)
        {
            MessageHandler.DebugEntry();

            MessageHandler.DebugEnhancedFormat(CultureInfo.InvariantCulture, "parserText:\n'{0}'", parserText);

            for (int indexOpening = parserText.IndexOf(lineComment, 0, StringComparison.OrdinalIgnoreCase);
                indexOpening >= 0;
                indexOpening = parserText.IndexOf(lineComment, 0, StringComparison.OrdinalIgnoreCase))
            {
                int indexClosing = parserText.IndexOf(newLine, indexOpening, StringComparison.OrdinalIgnoreCase);

                if (indexClosing >= 0)
                {
                    string comment = parserText.Substring(indexOpening, indexClosing - indexOpening + 1);

                    MessageHandler.DebugEnhancedFormat(CultureInfo.InvariantCulture, "Removing {0}", comment);

                    parserText = parserText.Replace(comment, string.Empty);
                }
                else
                {
                    // A comment on the last line runs to the end of the text.
                    parserText = parserText.Substring(0, indexOpening);
                }
            }

            MessageHandler.DebugEnhancedFormat(CultureInfo.InvariantCulture, "parserText:\n'{0}'", parserText);

            MessageHandler.DebugExit();
        }

        /// <summary>
        /// Deleting the backslash and carriage return pairs joins a value written over several
        /// lines back into one line. The indent spaces left behind are removed by the Trim calls
        /// around each element.
        /// </summary>
        private static void RemoveLineContinuations(ref string parserText)
        {
            MessageHandler.DebugEntry();

            MessageHandler.DebugEnhancedFormat(CultureInfo.InvariantCulture, "parserText:\n'{0}'", parserText);

            parserText = parserText.Replace(lineContinuation, string.Empty);

            MessageHandler.DebugEnhancedFormat(CultureInfo.InvariantCulture, "parserText:\n'{0}'", parserText);

            MessageHandler.DebugExit();
        }

        /// <summary>
        /// Strips one outer pair of braces when the trimmed text both starts and ends with one,
        /// turning "{ 1, 2 }" into "1, 2", and reports whether it did. ArrayElement and
        /// StructureElement treat false as a malformed value.
        /// </summary>
        private static bool RemoveComplexBraces(ref string parserText)
        {
            MessageHandler.DebugEntry();

            bool bRetVal = false;

            parserText = parserText.Trim();

            if (parserText.StartsWith(HtfText.openingBrace, StringComparison.OrdinalIgnoreCase)
                && parserText.EndsWith(HtfText.closingBrace, StringComparison.OrdinalIgnoreCase))
            {
                bRetVal = true;

                // Both braces are single characters, so Substring(1, Length - 2) keeps exactly
                // what lies between them.
                parserText = parserText.Substring(1, parserText.Length-2).Trim();
            }

            MessageHandler.DebugExit(bRetVal);

            return bRetVal;
        }

        /// <summary>
        /// Nesting depth for indenting serialized output, shared by every HtfText instance. It
        /// starts at -1 so that the first ComplexOpen brings it to 0. Each ComplexOpen must be
        /// matched by a ComplexClose, and serializations must not run interleaved, or later output
        /// is indented wrongly.
        /// </summary>
        private static int mIndentLevel = -1;

        /// <summary>
        /// Returns one space per nesting level. At level -1, outside any brace, new string throws
        /// ArgumentOutOfRangeException, so Indent and LineContinuation are used only between
        /// ComplexOpen and ComplexClose.
        /// </summary>
        private static string Indent()
        {
            MessageHandler.DebugEntry();

            string retVal = new string(' ', mIndentLevel);

            MessageHandler.DebugExit(retVal);

            return retVal;
        }

        /// <summary>
        /// Ends the current line with a space, a backslash and a carriage return, then indents the
        /// next line. These pairs are exactly what RemoveLineContinuations deletes, so the layout
        /// never reaches the value parsers.
        /// </summary>
        private static string LineContinuation()
        {
            MessageHandler.DebugEntry();

            StringBuilder retVal = new StringBuilder();

            retVal.Append(" ");
            retVal.Append(lineContinuation[0]);
            retVal.Append(lineContinuation[1]);
            retVal.Append(Indent());

            MessageHandler.DebugExit(retVal);

            return retVal.ToString();
        }

        /// <summary>
        /// Raises the indent before writing, so the brace and the items after it start on a new
        /// line one space deeper. At the top level the result is a space, the continuation pair and
        /// an unindented brace.
        /// </summary>
        private static string ComplexOpen()
        {
            MessageHandler.DebugEntry();

            StringBuilder retVal = new StringBuilder();

            mIndentLevel++;

            retVal.Append(LineContinuation());
            retVal.Append(openingBrace);

            MessageHandler.DebugExit(retVal);

            return retVal.ToString();
        }

        /// <summary>
        /// Writes the closing brace on its own line at the current level and only then lowers the
        /// indent, so it lines up with its opening brace. For a structure with two unsigned 8-bit
        /// fields and no comments, the output is a brace line, then a line holding 0x01, 0x02, then
        /// a closing brace line.
        /// </summary>
        private static string ComplexClose()
        {
            MessageHandler.DebugEntry();

            StringBuilder retVal = new StringBuilder();

            retVal.Append(LineContinuation());
            retVal.Append(closingBrace);

            mIndentLevel--;

            MessageHandler.DebugExit(retVal);

            return retVal.ToString();
        }
        /// <summary>
        /// Flags that add block comments to serialized output. FieldNames labels structures and
        /// their fields, and ValueRange appends the allowed range to numbers and the list of values
        /// to enums. Any style other than None also puts array items and structure fields on
        /// separate lines.
        /// </summary>
        [FlagsAttribute]
        public enum CommentStyles
        {
            None = 0,
            FieldNames = 1,
            ValueRange = 2,
        }

        /// <summary>
        /// Writes only the value text, followed by a newline; the key and its '=' are not part of
        /// it. The value must have the shape the metadata expects: an array key needs an object[]
        /// and a structure needs a Dictionary, or a cast throws.
        /// </summary>
        public string Serialize(KeyValuePair<string, object> value, CommentStyles commentStyle)
        {
            MessageHandler.DebugEntry();

            StringBuilder retVal = new StringBuilder();

            retVal.Append(new Element(mMetadata).Serialize(value, commentStyle));

            retVal.Append(newLine);

            MessageHandler.DebugExit(retVal);

            return retVal.ToString();
        }

        /// <summary>
        /// Expects text of the form key = value, where the key is a name or a number matched
        /// against the metadata's Psid. Null or empty text throws ArgumentNullException. Other
        /// failures return false with an Exception or partial value in the pair, and exceptions
        /// thrown inside SimpleElement.Deserialize are caught there and stored as the value.
        /// </summary>
        public bool Deserialize(string parserText, out KeyValuePair<string, object> value)
        {
            MessageHandler.DebugEntry();

            if (string.IsNullOrEmpty(parserText))
            {
                throw new ArgumentNullException("parserText");
            }

            bool retVal = false;

            {
                MessageHandler.DebugEnhancedFormat(CultureInfo.InvariantCulture, "parserText:\n'{0}'", parserText);

                char[] newLineCharacters = new char[] { '\r', '\n' };

                parserText = parserText.TrimStart(newLineCharacters);
                parserText = parserText.TrimEnd(newLineCharacters);

                MessageHandler.DebugEnhancedFormat(CultureInfo.InvariantCulture, "parserText:\n'{0}'", parserText);

                // A # comment runs to the next newline and is removed along with it, which drops
                // the label line written by KeyID.Serialize.
                RemoveLineComments(ref parserText);

                MessageHandler.DebugEnhancedFormat(CultureInfo.InvariantCulture, "parserText:\n'{0}'", parserText);

                RemoveLineContinuations(ref parserText);

                MessageHandler.DebugEnhancedFormat(CultureInfo.InvariantCulture, "parserText:\n'{0}'", parserText);

                // Validate also cuts parserText down to the text after the first '=', so the
                // element parsers see only the value.
                if (new KeyID(mMetadata).Validate(ref parserText))
                {
                    retVal = new Element(mMetadata).Deserialize(parserText, out value);
                }
                else
                {
                    MessageHandler.DebugBasic("Failed to find PSID in metadata");

                    // The key did not match, so the value slot carries an Exception under the
                    // metadata's name and the method returns false.
                    value = new KeyValuePair<string, object>(mMetadata.Name,
                        new Exception("Failed to find PSID in metadata"));
                }
            }

            MessageHandler.DebugExit(retVal);

            return retVal;
        }

        /// <summary>
        /// The placeholder value for this key. It is null for numbers and enums, an empty string or
        /// zero-length byte array for string formats, and a dictionary of field placeholders for a
        /// structure. Serialize writes a null number or enum as blanks such as 0x__ or _.
        /// </summary>
        public KeyValuePair<string, object> Empty
        {
            get
            {
                MessageHandler.DebugEntry();

                KeyValuePair<string, object> emptyValue = new Element(mMetadata).Empty;

                MessageHandler.DebugExit(emptyValue);

                return emptyValue;
            }
        }

        /// <summary>
        /// Both checks happen up front because EnumElement and StructureElement read
        /// metadata.Details without null checks and would otherwise throw NullReferenceException
        /// later.
        /// </summary>
        public HtfText(Metadata metadata)
        {
            MessageHandler.DebugEntry();

            if (metadata == null)
            {
                throw new ArgumentNullException("metadata");
            }

            if (metadata.Details == null)
            {
                throw new ArgumentNullException("metadata (details)");
            }

            mMetadata = metadata;

            MessageHandler.DebugExit();
        }

        /// <summary>
        /// Common shape of the element handlers. Each handler is created for a single call and
        /// holds the metadata of the node it handles. It returns its result as a key/value pair
        /// keyed by that node's Name. Deserialize reports success through its bool, and on failure
        /// the value may be an Exception.
        /// </summary>
        private abstract class BaseElement
        {
            protected internal Metadata mMetadata;
            internal abstract string Serialize(KeyValuePair<string, object> value, CommentStyles commentStyle);
            internal abstract bool Deserialize(string text, out KeyValuePair<string, object> value);
            internal abstract KeyValuePair<string, object> Empty { get;}
            public BaseElement(Metadata metadata)
            {
                MessageHandler.DebugEntry();

                mMetadata = metadata;

                MessageHandler.DebugExit();
            }
        }

        /// <summary>
        /// Handles Unicodestring8 keys. Metadata.Format chooses the text form: unicode_string gives
        /// quoted text, mac_addr gives colon-separated hex bytes, and any other format gives a
        /// bracketed list of hex bytes. Min and Max bound the length here, and a length outside
        /// them is only logged.
        /// </summary>
        private sealed class StringElement : BaseElement
        {
            /// <summary>
            /// Writes the string between double quotes exactly as it is, with no escaping. A null
            /// value gives an unquoted placeholder, which ParseUnicodeString rejects until the user
            /// replaces it.
            /// </summary>
            private string FormatUnicodeString(object value, CommentStyles commentStyle)
            {
                MessageHandler.DebugEntry();

                StringBuilder retVal = new StringBuilder();

                if (value == null)
                {
                    retVal.Append("Unicode string");
                }
                else
                {
                    string theString = Convert.ToString(value);

                    if (theString.Length < mMetadata.Min)
                    {
                        MessageHandler.DebugBasicFormat(CultureInfo.InvariantCulture, "String length {0} is < max {1}",
                            theString.Length, mMetadata.Min);
                    }
                    if (theString.Length > mMetadata.Max)
                    {
                        MessageHandler.DebugBasicFormat(CultureInfo.InvariantCulture, "String length {0} is > max {1}",
                            theString.Length, mMetadata.Max);
                    }
                    retVal.Append(quote);
                    retVal.Append(theString);
                    retVal.Append(quote);
                }

                string serializedValue = retVal.ToString();

                MessageHandler.DebugExit(retVal);

                return serializedValue;
            }

            private bool ParseUnicodeString(string text, out object value)
            {
                MessageHandler.DebugEntry();

                value = string.Empty;

                bool bRetVal = false;

                // Both ends must be quotes. The text between them is trimmed, so spaces just
                // inside the quotes are not kept. A length outside Min and Max is logged but still
                // accepted.
                if (text.StartsWith(quote, StringComparison.OrdinalIgnoreCase)
                    && text.EndsWith(quote, StringComparison.OrdinalIgnoreCase))
                {
                    text = text.Substring(1, text.Length - 2).Trim();

                    if (text.Length < mMetadata.Min)
                    {
                        MessageHandler.DebugBasicFormat(CultureInfo.InvariantCulture, "String length {0} is < max {1}", text.Length,
                            mMetadata.Min);
                    }
                    if (text.Length > mMetadata.Max)
                    {
                        MessageHandler.DebugBasicFormat(CultureInfo.InvariantCulture, "String length {0} is > max {1}", text.Length,
                            mMetadata.Max);
                    }
                    value = text;

                    bRetVal = true;
                }
                else
                {
                    MessageHandler.DebugBasicFormat(CultureInfo.InvariantCulture, "Invalid unicode string format\n{0}", text);
                }

                MessageHandler.DebugExit(bRetVal);

                return bRetVal;
            }

            /// <summary>
            /// For a non-null value, writes exactly Min byte positions as two-digit uppercase hex
            /// joined by colons; bytes past Min are not written. Six bytes 0A to 0F with Min 6 give
            /// 0A:0B:0C:0D:0E:0F. A null value gives six blank pairs. The zero-length array from
            /// Empty gives Min blank pairs with no colons, because a colon follows only an existing
            /// byte that is not the last.
            /// </summary>
            private string FormatMACAddress(object value, CommentStyles commentStyle)
            {
                MessageHandler.DebugEntry();

                StringBuilder retVal = new StringBuilder();

                if (value == null)
                {
                    retVal.Append("__:__:__:__:__:__");
                }
                else
                {
                    byte[] theArray = (byte[])value;

                    if (theArray.Length < mMetadata.Min)
                    {
                        MessageHandler.DebugBasicFormat(CultureInfo.InvariantCulture, "Octet string length {0} is < max {1}",
                            theArray.Length, mMetadata.Min);
                    }
                    if (theArray.Length > mMetadata.Max)
                    {
                        MessageHandler.DebugBasicFormat(CultureInfo.InvariantCulture, "Octet string length {0} is > max {1}",
                            theArray.Length, mMetadata.Max);
                    }
                    for (int index=0; index<mMetadata.Min; index++)
                    {
                        if (index < theArray.Length)
                        {
                            retVal.Append(theArray[index].ToString("X2", CultureInfo.InvariantCulture));
                        }
                        else
                        {
                            retVal.Append("__");
                        }
                        if (index < theArray.Length - 1)
                        {
                            retVal.Append(":");
                        }
                    }
                }

                string serializedValue = retVal.ToString();

                MessageHandler.DebugExit(serializedValue);

                return serializedValue;
            }

            /// <summary>
            /// Splits on colons, drops empty parts, and parses each part as hex; the result is true
            /// only if every part parsed. "0a:0B:ff" gives the bytes 0x0A, 0x0B and 0xFF. A blank
            /// pair such as __ fails to parse, which leaves a zero byte and makes the result false.
            /// Empty text gives a zero-length array and true.
            /// </summary>
            private bool ParseMACAddress(string text, out object value)
            {
                MessageHandler.DebugEntry();

                bool bRetVal = true;

                text = text.Trim();

                {
                    string[] stringArray = text.Split(new char[] { ':' }, StringSplitOptions.RemoveEmptyEntries);

                    byte[] byteArray = new byte[stringArray.Length];

                    for (int index = 0; index < stringArray.Length; index++)
                    {
                        bRetVal &= byte.TryParse(stringArray[index], NumberStyles.HexNumber, null, out byteArray[index]);
                    }

                    if (byteArray.Length < mMetadata.Min)
                    {
                        MessageHandler.DebugBasicFormat(CultureInfo.InvariantCulture, "MAC address string length {0} is < max {1}",
                            byteArray.Length, mMetadata.Min);
                    }
                    if (byteArray.Length > mMetadata.Max)
                    {
                        MessageHandler.DebugBasicFormat(CultureInfo.InvariantCulture, "MAC address string length {0} is > max {1}",
                            byteArray.Length, mMetadata.Max);
                    }
                    value = byteArray;
                }

                MessageHandler.DebugExit(bRetVal);

                return bRetVal;
            }

            /// <summary>
            /// Writes the bytes as uppercase two-digit hex between brackets, one space apart and
            /// one space inside each bracket, for example [ 0A FF ]. Every byte is written,
            /// whatever Min and Max say. The null placeholder does not parse back, because its __
            /// and ... parts are not hex.
            /// </summary>
            private string FormatOctetString(object value, CommentStyles commentStyle)
            {
                MessageHandler.DebugEntry();

                StringBuilder retVal = new StringBuilder();

                if (value == null)
                {
                    retVal.Append("[ __ ...]");
                }
                else
                {
                    byte[] theArray = (byte[])value;
                    retVal.Append("[");
                    retVal.Append(" ");

                    if (theArray.Length < mMetadata.Min)
                    {
                        MessageHandler.DebugBasicFormat(CultureInfo.InvariantCulture, "Octet length {0} is < max {1}", theArray.Length,
                            mMetadata.Min);
                    }
                    if (theArray.Length > mMetadata.Max)
                    {
                        MessageHandler.DebugBasicFormat(CultureInfo.InvariantCulture, "Octet length {0} is > max {1}", theArray.Length,
                            mMetadata.Max);
                    }
                    for (int index = 0; index < theArray.Length; index++)
                    {
                        retVal.Append(theArray[index].ToString("X2", CultureInfo.InvariantCulture));
                        if (index < theArray.Length - 1)
                        {
                            retVal.Append(" ");
                        }
                    }
                    retVal.Append(" ");
                    retVal.Append("]");
                }

                string serializedValue = retVal.ToString();

                MessageHandler.DebugExit(serializedValue);

                return serializedValue;
            }

            /// <summary>
            /// The text must be bracketed. The bytes are hex separated by spaces, and repeated
            /// spaces are allowed. If the brackets are missing, value stays null and the method
            /// returns false.
            /// </summary>
            private bool ParseOctetString(string text, out object value)
            {
                MessageHandler.DebugEntry();

                value = null;

                bool bRetVal = true;

                text = text.Trim();

                if (text.StartsWith(HtfText.openingBracket, StringComparison.OrdinalIgnoreCase)
                    && text.EndsWith(HtfText.closingBracket, StringComparison.OrdinalIgnoreCase))
                {
                    text = text.Substring(1, text.Length - 2).Trim();

                    {
                        // Each part must be hex that fits in a byte. A part that fails leaves a
                        // zero in its slot and makes the result false, but the array is still
                        // returned, so "[ 0A ZZ ]" gives 0x0A, 0x00 and false.
                        string[] stringArray = text.Split(new char[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);

                        byte[] byteArray = new byte[stringArray.Length];

                        for (int index = 0; index < stringArray.Length; index++)
                        {
                            bRetVal &= byte.TryParse(stringArray[index], NumberStyles.HexNumber, null, out byteArray[index]);
                        }

                        if (byteArray.Length < mMetadata.Min)
                        {
                            MessageHandler.DebugBasicFormat(CultureInfo.InvariantCulture, "String length {0} is < max {1}", byteArray.Length,
                                mMetadata.Min);
                        }
                        if (byteArray.Length > mMetadata.Max)
                        {
                            MessageHandler.DebugBasicFormat(CultureInfo.InvariantCulture, "String length {0} is > max {1}", byteArray.Length,
                                mMetadata.Max);
                        }
                        value = byteArray;
                    }
                }
                else
                {
                    MessageHandler.DebugBasicFormat(CultureInfo.InvariantCulture, "Invalid octet string format\n{0}", text);

                    bRetVal = false;
                }

                MessageHandler.DebugExit(bRetVal);

                return bRetVal;
            }

            /// <summary>
            /// Format names are compared ignoring case. Anything other than unicode_string and
            /// mac_addr, including an empty or null Format, is treated as an octet string.
            /// </summary>
            internal override string Serialize(KeyValuePair<string, object> value, CommentStyles commentStyle)
            {
                MessageHandler.DebugEntry();

                string retVal = string.Empty;

                if (string.Compare(mMetadata.Format, "unicode_string", StringComparison.OrdinalIgnoreCase) == 0)
                {
                    retVal = FormatUnicodeString(value.Value, commentStyle);
                }
                else if (string.Compare(mMetadata.Format, "mac_addr", StringComparison.OrdinalIgnoreCase) == 0)
                {
                    retVal = FormatMACAddress(value.Value, commentStyle);
                }
                else
                {
                    retVal = FormatOctetString(value.Value, commentStyle);
                }

                MessageHandler.DebugExit(retVal);

                return retVal;
            }

            /// <summary>
            /// Uses the same format choice as Serialize, so text is parsed in the form it was
            /// written in. The pair carries theValue even on failure (an empty string for a unicode
            /// string, null for a bracketless octet string), so callers must decide by the returned
            /// bool.
            /// </summary>
            internal override bool Deserialize(string text, out KeyValuePair<string, object> value)
            {
                MessageHandler.DebugEntry();

                MessageHandler.DebugEnhancedFormat(CultureInfo.InvariantCulture, "Parsing {0} from\n'{1}'", mMetadata.Name, text);

                object theValue = null;

                bool bRetVal = true;

                if (string.Compare(mMetadata.Format, "unicode_string", StringComparison.OrdinalIgnoreCase) == 0)
                {
                    bRetVal = ParseUnicodeString(text, out theValue);
                }
                else if (string.Compare(mMetadata.Format, "mac_addr", StringComparison.OrdinalIgnoreCase) == 0)
                {
                    bRetVal = ParseMACAddress(text, out theValue);
                }
                else
                {
                    bRetVal = ParseOctetString(text, out theValue);
                }

                value = new KeyValuePair<string, object>(mMetadata.Name, theValue);

                MessageHandler.DebugExit(bRetVal);

                return bRetVal;
            }

            internal override KeyValuePair<string, object> Empty
            {
                get
                {
                    MessageHandler.DebugEntry();

                    // The empty value is an empty string for a unicode string, else a zero-length
                    // byte array rather than null, so Serialize writes "", "[  ]" or MAC blanks
                    // instead of the null placeholder.
                    object empty = (string.Compare(mMetadata.Format, "unicode_string", StringComparison.OrdinalIgnoreCase) == 0)
                        ? (object)string.Empty : new byte[0];
                    KeyValuePair<string, object> emptyValue = new KeyValuePair<string, object>(mMetadata.Name, empty);

                    MessageHandler.DebugExit(emptyValue);

                    return emptyValue;
                }
            }

            public StringElement(Metadata metadata) : base(metadata) { }
        }

        /// <summary>
        /// Unsigned integer handler. mBitWidth is the field width in bits: SimpleElement sets it to
        /// 8, 16, 32 or 64 unless a structure field supplies its own width. It sets the number of
        /// hex digits and masks values and range limits.
        /// </summary>
        private sealed class UIntElement : BaseElement
        {
            private readonly int mBitWidth;

            /// <summary>
            /// Hex output is 0x plus (width + 3) / 4 zero-padded uppercase digits, after masking to
            /// the low width bits: 300 at width 8 masks to 0x2C, and 5 at width 12 gives 0x005.
            /// Null gives 0x and one underscore per digit, or a single underscore in decimal. At
            /// width 0 the shift count of 64 is reduced to 0 by C#, so nothing is masked and X0
            /// prints as many digits as needed. A negative value makes Convert.ToUInt64 throw.
            /// </summary>
            internal static string Format(object value, bool hexMode, int hexWidth)
            {
                MessageHandler.DebugEntry();

                StringBuilder retVal = new StringBuilder();

                if (hexMode)
                {
                    retVal.Append("0x");
                }

                if (value == null)
                {
                    if (hexMode)
                    {
                        hexWidth = (hexWidth+3)/4;

                        retVal.Append(new String('_', hexWidth));
                    }
                    else
                    {
                        retVal.Append("_");
                    }
                }
                else
                {
                    ulong theValue = Convert.ToUInt64(value, CultureInfo.InvariantCulture);

                    if (hexMode)
                    {
                        ulong myMask = ulong.MaxValue >> HtfText.BiggestFieldWidthAllowed - hexWidth;

                        theValue = theValue & myMask;

                        hexWidth = (hexWidth + 3)/4;

                        retVal.Append(theValue.ToString(string.Format(CultureInfo.InvariantCulture, "X{0}", hexWidth), CultureInfo.InvariantCulture));
                    }
                    else
                    {
                        retVal.Append(theValue.ToString(CultureInfo.InvariantCulture));
                    }
                }

                string serializedValue = retVal.ToString();

                MessageHandler.DebugExit(serializedValue);

                return serializedValue;
            }

            /// <summary>
            /// Unsigned values are written in hex unless Format is UNSIGNED_DECIMAL or
            /// SIGNED_DECIMAL, ignoring case. With ValueRange, the comment shows Min raised to at
            /// least zero and Max capped at the largest value the width holds. Value 5 at width 8
            /// with Min 0 and Max 1000 gives 0x05 followed by a comment holding 0x00..0xFF.
            /// </summary>
            internal override string Serialize(KeyValuePair<string, object> value, CommentStyles commentStyle)
            {
                MessageHandler.DebugEntry();

                bool hexFormat = true;

                if (!string.IsNullOrEmpty(mMetadata.Format))
                {
                    switch (mMetadata.Format.ToUpperInvariant())
                    {
                        case "UNSIGNED_DECIMAL":
                        case "SIGNED_DECIMAL":
                            hexFormat = false;
                            break;
                    }
                }

                StringBuilder retVal = new StringBuilder();

                retVal.Append(Format(value.Value, hexFormat, mBitWidth));

                if ((commentStyle & HtfText.CommentStyles.ValueRange) != HtfText.CommentStyles.None)
                {
                    ulong bitWidthLimit = 0x0;
                    ulong fabMin = Math.Max((ulong)mMetadata.Min, bitWidthLimit);

                    // Subtraction binds tighter than the shift, so this is MaxValue >> (64 -
                    // width): 0xFF at width 8 and 0xFFFF at width 16.
                    ulong absoluteLimit = ulong.MaxValue >> HtfText.BiggestFieldWidthAllowed - mBitWidth;
                    ulong fabMax = Math.Min((ulong)mMetadata.Max, absoluteLimit);

                    retVal.Append(space);
                    retVal.Append(openingComment);
                    retVal.Append(space);
                    retVal.Append(Format(fabMin, hexFormat, mBitWidth));
                    retVal.Append(range);
                    retVal.Append(Format(fabMax, hexFormat, mBitWidth));
                    retVal.Append(space);
                    retVal.Append(closingComment);
                }

                string serializedValue = retVal.ToString();

                MessageHandler.DebugExit(serializedValue);

                return serializedValue;
            }

            /// <summary>
            /// Accepts decimal, or hex after a 0x prefix in either case, with any trailing U
            /// characters removed. "0x1fu" is uppercased to 0X1FU, trimmed to 0X1F, stripped to 1F
            /// and parsed as 31. The result is a ulong that is not checked against the width or
            /// against Min and Max. On failure TryParse leaves 0, and that 0 is still placed in the
            /// pair.
            /// </summary>
            internal override bool Deserialize(string text, out KeyValuePair<string, object> value)
            {
                MessageHandler.DebugEntry();

                MessageHandler.DebugEnhancedFormat(CultureInfo.InvariantCulture, "Parsing {0} from\n'{1}'", mMetadata.Name, text);

                bool bRetVal = false;

                ulong temp;

                text = text.ToUpperInvariant();

                if (text.EndsWith("U", StringComparison.OrdinalIgnoreCase))
                {
                    text = text.TrimEnd(new char[] { 'U' });
                }

                if (text.StartsWith("0X", StringComparison.OrdinalIgnoreCase))
                {
                    text = text.Replace("0X", string.Empty);

                    bRetVal = ulong.TryParse(text, NumberStyles.HexNumber, CultureInfo.InvariantCulture, out temp);
                }
                else
                {
                    bRetVal = ulong.TryParse(text, NumberStyles.Integer, CultureInfo.InvariantCulture, out temp);
                }

                value = new KeyValuePair<string, object>(mMetadata.Name, temp);

                MessageHandler.DebugExit(bRetVal);

                return bRetVal;
            }

            /// <summary>
            /// Null is the empty unsigned value, and Format writes it as blanks.
            /// </summary>
            internal override KeyValuePair<string, object> Empty
            {
                get
                {
                    MessageHandler.DebugEntry();

                    KeyValuePair<string, object> emptyValue = new KeyValuePair<string, object>(mMetadata.Name, null);

                    MessageHandler.DebugExit(emptyValue);

                    return emptyValue;
                }
            }

            public UIntElement(Metadata metadata, int bitWidth) : base(metadata)
            {
                MessageHandler.DebugEntry();

                this.mBitWidth = bitWidth;

                MessageHandler.DebugExit();
            }

            /// <summary>
            /// Width 0 is used only by SimpleElement.Empty, and Empty does not read the width.
            /// </summary>
            public UIntElement(Metadata metadata) : this(metadata, 0) { }
        }

        /// <summary>
        /// Signed integer handler, the counterpart of UIntElement. It writes decimal by default and
        /// writes hex as two's complement limited to the field width.
        /// </summary>
        private sealed class IntElement : BaseElement
        {
            private readonly int mBitWidth;

            /// <summary>
            /// Negative values in hex are masked to the field width, so they appear as their two's
            /// complement bits: -1 at width 8 is 0xFF, and -2 at width 16 is 0xFFFE. At width 64
            /// the shift count is 0, every bit is kept, and -1 gives sixteen F digits. Decimal
            /// output keeps the minus sign.
            /// </summary>
            internal static string Format(object value, bool hexMode, int hexWidth)
            {
                MessageHandler.DebugEntry();

                StringBuilder retVal = new StringBuilder();

                if (hexMode)
                {
                    retVal.Append("0x");
                }

                if (value == null)
                {
                    if (hexMode)
                    {
                        hexWidth = (hexWidth + 3)/4;

                        retVal.Append(new String('_', hexWidth));
                    }
                    else
                    {
                        retVal.Append("_");
                    }
                }
                else
                {
                    long theValue = Convert.ToInt64(value, CultureInfo.InvariantCulture);

                    if (hexMode)
                    {
                        // The unsigned mask is cast to long. At width 64 the cast gives -1, which
                        // keeps every bit in the AND below.
                        long myMask = (long)(ulong.MaxValue >> HtfText.BiggestFieldWidthAllowed - hexWidth);

                        theValue = theValue & myMask;

                        hexWidth = (hexWidth + 3)/4;

                        retVal.Append(theValue.ToString(string.Format(CultureInfo.InvariantCulture, "X{0}", hexWidth), CultureInfo.InvariantCulture));
                    }
                    else
                    {
                        retVal.Append(theValue.ToString(CultureInfo.InvariantCulture));
                    }
                }

                string serializedValue = retVal.ToString();

                MessageHandler.DebugExit(serializedValue);

                return serializedValue;
            }

            /// <summary>
            /// Decimal unless Format is HEXADECIMAL, ignoring case; the decimal cases are listed
            /// but keep the default. The range comment clamps Min and Max to what the width can
            /// hold, so width 8 with Min -1000 and Max 1000 shows -128..127.
            /// </summary>
            internal override string Serialize(KeyValuePair<string, object> value, CommentStyles commentStyle)
            {
                MessageHandler.DebugEntry();

                bool hexFormat = false;

                if (!string.IsNullOrEmpty(mMetadata.Format))
                {
                    switch (mMetadata.Format.ToUpperInvariant())
                    {
                        case "HEXADECIMAL":
                            hexFormat = true;
                            break;
                        case "SIGNED_DECIMAL":
                        case "UNSIGNED_DECIMAL":
                            break;
                    }
                }

                StringBuilder retVal = new StringBuilder();

                retVal.Append(Format(value.Value, hexFormat, mBitWidth));

                if ((commentStyle & HtfText.CommentStyles.ValueRange) != HtfText.CommentStyles.None)
                {
                    // Shifting long.MinValue right is arithmetic, so the sign is kept: width 8
                    // gives -128 and width 16 gives -32768. The matching MaxValue shift below
                    // gives 127 and 32767.
                    long bitWidthLimit = long.MinValue >> HtfText.BiggestFieldWidthAllowed - mBitWidth;
                    long fabMin = Math.Max(mMetadata.Min, bitWidthLimit);

                    long absoluteLimit = long.MaxValue >> HtfText.BiggestFieldWidthAllowed - mBitWidth;
                    long fabMax = Math.Min(mMetadata.Max, absoluteLimit);

                    retVal.Append(space);
                    retVal.Append(openingComment);
                    retVal.Append(space);
                    retVal.Append(Format(fabMin, hexFormat, mBitWidth));
                    retVal.Append(range);
                    retVal.Append(Format(fabMax, hexFormat, mBitWidth));
                    retVal.Append(space);
                    retVal.Append(closingComment);
                }

                string serializedValue = retVal.ToString();

                MessageHandler.DebugExit(serializedValue);

                return serializedValue;
            }

            /// <summary>
            /// Accepts decimal with an optional sign, or hex after 0x, and removes and logs any
            /// trailing U. Hex is read as a bit pattern and sign-extended from the field width,
            /// while decimal is read as written. Neither is checked against Min and Max, and on
            /// failure the pair still carries 0.
            /// </summary>
            internal override bool Deserialize(string text, out KeyValuePair<string, object> value)
            {
                MessageHandler.DebugEntry();

                MessageHandler.DebugEnhancedFormat(CultureInfo.InvariantCulture, "Parsing {0} from\n'{1}'", mMetadata.Name, text);

                long temp;

                bool bRetVal = false;

                // Unlike UIntElement there is no uppercasing here, so "0x" and "u" are matched
                // without regard to case, and the suffix is trimmed in either case.
                if (text.EndsWith("U", StringComparison.OrdinalIgnoreCase))
                {
                    MessageHandler.DebugBasicFormat(CultureInfo.InvariantCulture, "Unsigned number ({0}) passed to Int", text);

                    text = text.TrimEnd(new char[] { 'U', 'u' });
                }

                if (text.StartsWith("0X", StringComparison.OrdinalIgnoreCase))
                {
                    MessageHandler.DebugBasicFormat(CultureInfo.InvariantCulture, "Hex number ({0}) passed to Int", text);

                    // The hex digits are read as an unsigned bit pattern. A value above the signed
                    // maximum for the width is then reinterpreted as negative. For example, "0xFF"
                    // at width 8 gives 255, whose sign bit is extended to -1.
                    bRetVal = long.TryParse(text.Substring(2), NumberStyles.HexNumber, CultureInfo.InvariantCulture, out temp);

                    if (bRetVal)
                    {
                        // Values up to this limit are non-negative in the field. 0x8000 at width
                        // 16 is 32768, which is above 32767, so it becomes -32768. At width 64 the
                        // limit is long.MaxValue, so no extension happens; a 16-digit pattern with
                        // its top bit set already parses as negative.
                        long absoluteLimit = long.MaxValue >> HtfText.BiggestFieldWidthAllowed - mBitWidth;

                        if (temp > absoluteLimit)
                        {
                            // The field's top bit is its sign bit, whatever the width.
                            temp = (temp << HtfText.BiggestFieldWidthAllowed - mBitWidth) >> HtfText.BiggestFieldWidthAllowed - mBitWidth;
                        }
                    }
                }
                else
                {
                    // NumberStyles.Integer allows surrounding spaces and a leading sign, so -5 is
                    // read directly.
                    bRetVal = long.TryParse(text, NumberStyles.Integer, CultureInfo.InvariantCulture, out temp);
                }

                value = new KeyValuePair<string, object>(mMetadata.Name, temp);

                MessageHandler.DebugExit(bRetVal);

                return bRetVal;
            }

            internal override KeyValuePair<string, object> Empty
            {
                get
                {
                    MessageHandler.DebugEntry();

                    KeyValuePair<string, object> emptyValue = new KeyValuePair<string, object>(mMetadata.Name, null);

                    MessageHandler.DebugExit(emptyValue);

                    return emptyValue;
                }
            }

            public IntElement(Metadata metadata, int bitWidth) : base(metadata)
            {
                MessageHandler.DebugEntry();

                this.mBitWidth = bitWidth;

                MessageHandler.DebugExit();
            }

            public IntElement(Metadata metadata) : this(metadata, 0) { }
        }

        /// <summary>
        /// Enum handler built on the name/value pairs in Details.Enums, which it scans in order.
        /// Deserialize produces an int, and Format also accepts a name string.
        /// </summary>
        private sealed class EnumElement : BaseElement
        {
            /// <summary>
            /// For an int, looks up the name by value and takes the first match. For a string,
            /// echoes it back only if it equals a name exactly, case included. Null gives an
            /// underscore. A value with no matching name, or of another type such as long, gives an
            /// empty string.
            /// </summary>
            internal string Format(object value)
            {
                MessageHandler.DebugEntry();

                StringBuilder retVal = new StringBuilder();

                if (value == null)
                {
                    retVal.Append("_");
                }
                else
                {
                    if (typeof(Int32) == value.GetType())
                    {
                        Int32 theValue = (Int32)value;
                        foreach (KeyValuePair<string, int> enumMetadata in mMetadata.Details.Enums)
                        {
                            if (theValue == enumMetadata.Value)
                            {
                                retVal.Append(enumMetadata.Key);
                                break;
                            }
                        }
                    }
                    else if (typeof(string) == value.GetType())
                    {
                        string theValue = (string)value;

                        foreach (KeyValuePair<string, int> enumMetadata in mMetadata.Details.Enums)
                        {
                            if (theValue == enumMetadata.Key)
                            {
                                retVal.Append(enumMetadata.Key);

                                break;
                            }
                        }
                    }
                }

                string serializedValue = retVal.ToString();

                MessageHandler.DebugExit(serializedValue);

                return serializedValue;
            }

            /// <summary>
            /// With ValueRange, every name is listed with its number in parentheses, joined by |,
            /// after the chosen name. With entries OFF = 0 and ON = 1 and value 1, the output is ON
            /// followed by a comment holding OFF(0) | ON(1).
            /// </summary>
            internal override string Serialize(KeyValuePair<string, object> value, CommentStyles commentStyle)
            {
                MessageHandler.DebugEntry();

                StringBuilder retVal = new StringBuilder();

                retVal.Append(Format(value.Value));

                if ((commentStyle & HtfText.CommentStyles.ValueRange) != HtfText.CommentStyles.None)
                {
                    retVal.Append(space);
                    retVal.Append(openingComment);
                    retVal.Append(space);

                    // Dump all possible values
                    // to ensure the user can choose any
                    // of the valid enums including
                    // new ones accidentally
                    // introduced in a future release
                    int index = 1;
                    foreach (KeyValuePair<string, int> enumMetadata in mMetadata.Details.Enums)
                    {
                        // Passing the key as a string makes Format echo it back unchanged, since
                        // it equals its own entry.
                        retVal.Append(Format(enumMetadata.Key));
                        retVal.Append(openingParentheses);
                        retVal.Append(IntElement.Format(enumMetadata.Value, false, 0));
                        retVal.Append(closingParentheses);

                        // Do not append if this is the last item in the collection
                        if (index < mMetadata.Details.Enums.Count)
                        {
                            retVal.Append(" | ");
                        }

                        index++;
                    }

                    retVal.Append(space);
                    retVal.Append(closingComment);
                }

                string serializedValue = retVal.ToString();

                MessageHandler.DebugExit(serializedValue);

                return serializedValue;
            }

            /// <summary>
            /// Text that starts with a digit is read as an int after any trailing U is trimmed, and
            /// the number is not checked against the enum's values. Other text is matched against
            /// the names ignoring case. A leading minus is not a digit, so -1 goes to the name
            /// search. An empty text makes Char.IsNumber throw, and SimpleElement catches it and
            /// stores the exception as the value.
            /// </summary>
            internal override bool Deserialize(string text, out KeyValuePair<string, object> value)
            {
                MessageHandler.DebugEntry();

                MessageHandler.DebugEnhancedFormat(CultureInfo.InvariantCulture, "Parsing {0} from\n'{1}'", mMetadata.Name, text);

                bool bRetVal = false;

                text = text.ToUpperInvariant();

                object intValue = null;

                if (Char.IsNumber(text, 0))
                {
                    if (text.EndsWith("U", StringComparison.OrdinalIgnoreCase))
                    {
                        text = text.TrimEnd(new char[] { 'U' });
                    }

                    int temp;

                    // A trailing U is trimmed only on this numeric path, so a name that ends in U
                    // keeps it.
                    bRetVal = int.TryParse(text, NumberStyles.Integer, CultureInfo.InvariantCulture, out temp);
                    if (bRetVal)
                    {
                        intValue = temp;
                    }
                }
                else
                {
                    foreach (KeyValuePair<string, int> enumMetadata in mMetadata.Details.Enums)
                    {
                        if (string.Compare(text, enumMetadata.Key, StringComparison.OrdinalIgnoreCase) == 0)
                        {
                            intValue = enumMetadata.Value;

                            bRetVal = true;

                            break;
                        }
                    }
                }

                value = new KeyValuePair<string, object>(mMetadata.Name, intValue);

                MessageHandler.DebugExit(bRetVal);

                return bRetVal;
            }

            internal override KeyValuePair<string, object> Empty
            {
                get
                {
                    MessageHandler.DebugEntry();

                    KeyValuePair<string, object> emptyValue = new KeyValuePair<string, object>(mMetadata.Name, null);

                    MessageHandler.DebugExit(emptyValue);

                    return emptyValue;
                }
            }

            public EnumElement(Metadata metadata) : base(metadata) { }
        }

        /// <summary>
        /// Dispatcher for a single, non-array value. It picks the handler from MetadataType and,
        /// for Simple, from SimpleType. A zero mBitWidth selects the type's natural width of 8, 16,
        /// 32 or 64 bits; a non-zero width, which comes from a structure field, overrides it for
        /// every integer type.
        /// </summary>
        private sealed class SimpleElement : BaseElement
        {
            private readonly int mBitWidth;
            internal override string Serialize(KeyValuePair<string, object> value, CommentStyles commentStyle)
            {
                MessageHandler.DebugEntry();

                string retVal = string.Empty;

                // A type not handled here leaves the result empty, so nothing is written for that
                // value.
                switch (mMetadata.MetadataType)
                {
                    case MetadataTypes.Simple:
                        switch (mMetadata.SimpleType)
                        {
                            case SimpleElementTypes.Unicodestring8:
                                retVal = new StringElement(mMetadata).Serialize(value, commentStyle);
                                break;

                            case SimpleElementTypes.Unsigned8:
                                retVal = new UIntElement(mMetadata, mBitWidth == 0 ? 8 : mBitWidth).Serialize(value, commentStyle);
                                break;

                            case SimpleElementTypes.Unsigned16:
                                retVal = new UIntElement(mMetadata, mBitWidth == 0 ? 16 : mBitWidth).Serialize(value, commentStyle);
                                break;

                            case SimpleElementTypes.Unsigned32:
                                retVal = new UIntElement(mMetadata, mBitWidth == 0 ? 32 : mBitWidth).Serialize(value, commentStyle);
                                break;
                            case SimpleElementTypes.Unsigned64:
                                retVal = new UIntElement(mMetadata, mBitWidth == 0 ? HtfText.BiggestFieldWidthAllowed : mBitWidth).Serialize(value, commentStyle);
                                break;

                            case SimpleElementTypes.Signed8:
                                retVal = new IntElement(mMetadata, mBitWidth == 0 ? 8 : mBitWidth).Serialize(value, commentStyle);
                                break;

                            case SimpleElementTypes.Signed16:
                                retVal = new IntElement(mMetadata, mBitWidth == 0 ? 16 : mBitWidth).Serialize(value, commentStyle);
                                break;

                            case SimpleElementTypes.Signed32:
                                retVal = new IntElement(mMetadata, mBitWidth == 0 ? 32 : mBitWidth).Serialize(value, commentStyle);
                                break;
                            case SimpleElementTypes.Signed64:
                                retVal = new IntElement(mMetadata, mBitWidth == 0 ? HtfText.BiggestFieldWidthAllowed : mBitWidth).Serialize(value, commentStyle);
                                break;
                        }
                        break;

                    case MetadataTypes.Enum:
                        retVal = new EnumElement(mMetadata).Serialize(value, commentStyle);
                        break;

                    case MetadataTypes.Structure:
                        retVal = new StructureElement(mMetadata).Serialize(value, commentStyle);
                        break;
                }

                MessageHandler.DebugExit(retVal);

                return retVal;
            }

            /// <summary>
            /// Block comments are stripped from the whole text first, including those inside a
            /// structure, before any handler sees it. Every exception thrown below, such as a
            /// failed cast or a repeated field name, is caught and stored as the value, and false
            /// is returned.
            /// </summary>
            internal override bool Deserialize(string text, out KeyValuePair<string, object> value)
            {
                MessageHandler.DebugEntry();

                MessageHandler.DebugEnhancedFormat(CultureInfo.InvariantCulture, "Parsing {0} from\n'{1}'", mMetadata.Name, text);

                bool bRetVal = false;

                try
                {
                    HtfText.RemoveBlockComments(ref text);

                    text = text.Trim();

                    switch (mMetadata.MetadataType)
                    {
                        case MetadataTypes.Simple:
                            switch (mMetadata.SimpleType)
                            {
                                case SimpleElementTypes.Unicodestring8:
                                    bRetVal = new StringElement(mMetadata).Deserialize(text, out value);
                                    break;

                                case SimpleElementTypes.Unsigned8:
                                    bRetVal = new UIntElement(mMetadata, mBitWidth == 0 ? 8 : mBitWidth).Deserialize(text, out value);
                                    break;

                                case SimpleElementTypes.Unsigned16:
                                    bRetVal = new UIntElement(mMetadata, mBitWidth == 0 ? 16 : mBitWidth).Deserialize(text, out value);
                                    break;

                                case SimpleElementTypes.Unsigned32:
                                    bRetVal = new UIntElement(mMetadata, mBitWidth == 0 ? 32 : mBitWidth).Deserialize(text, out value);
                                    break;

                                case SimpleElementTypes.Unsigned64:
                                    bRetVal = new UIntElement(mMetadata, mBitWidth == 0 ? HtfText.BiggestFieldWidthAllowed : mBitWidth).Deserialize(text, out value);
                                    break;

                                case SimpleElementTypes.Signed8:
                                    bRetVal = new IntElement(mMetadata, mBitWidth == 0 ? 8 : mBitWidth).Deserialize(text, out value);
                                    break;

                                case SimpleElementTypes.Signed16:
                                    bRetVal = new IntElement(mMetadata, mBitWidth == 0 ? 16 : mBitWidth).Deserialize(text, out value);
                                    break;

                                case SimpleElementTypes.Signed32:
                                    bRetVal = new IntElement(mMetadata, mBitWidth == 0 ? 32 : mBitWidth).Deserialize(text, out value);
                                    break;

                                case SimpleElementTypes.Signed64:
                                    bRetVal = new IntElement(mMetadata, mBitWidth == 0 ? HtfText.BiggestFieldWidthAllowed : mBitWidth).Deserialize(text, out value);
                                    break;

                                // An unexpected SimpleType is reported through the value, and
                                // bRetVal stays false.
                                default:
                                    value = new KeyValuePair<string, object>(mMetadata.Name,
                                        new Exception(string.Format(CultureInfo.InvariantCulture, "Unexpected ElementType{0} in MetadataType.Simple",
                                            mMetadata.SimpleType)));

                                    break;
                            }
                            break;

                        case MetadataTypes.Enum:
                            bRetVal = new EnumElement(mMetadata).Deserialize(text, out value);
                            break;

                        case MetadataTypes.Structure:
                            bRetVal = new StructureElement(mMetadata).Deserialize(text, out value);
                            break;

                        default:
                            value = new KeyValuePair<string, object>(mMetadata.Name,
                                new Exception(string.Format(CultureInfo.InvariantCulture, "Unexpected ElementType{0} in MetadataType.Simple",
                                    mMetadata.SimpleType)));

                            break;
                    }
                }
                catch (Exception theException)
                {
                    MessageHandler.DebugBasic("Exception", theException);

                    value = new KeyValuePair<string, object>(mMetadata.Name, theException);
                }

                MessageHandler.DebugExit(bRetVal);

                return bRetVal;
            }

            /// <summary>
            /// Dispatches like Serialize, and a type it does not handle keeps the null value. The
            /// integer handlers are built without a width because their empty value is null
            /// whatever the width.
            /// </summary>
            internal override KeyValuePair<string, object> Empty
            {
                get
                {
                    MessageHandler.DebugEntry();

                    KeyValuePair<string, object> emptyValue = new KeyValuePair<string, object>(mMetadata.Name, null);

                    switch (mMetadata.MetadataType)
                    {
                        case MetadataTypes.Structure:
                            emptyValue = new StructureElement(mMetadata).Empty;
                            break;

                        case MetadataTypes.Enum:
                            emptyValue = new EnumElement(mMetadata).Empty;
                            break;

                        case MetadataTypes.Simple:
                            switch (mMetadata.SimpleType)
                            {
                                case SimpleElementTypes.Unicodestring8:
                                    emptyValue = new StringElement(mMetadata).Empty;
                                    break;

                                case SimpleElementTypes.Unsigned8:
                                case SimpleElementTypes.Unsigned16:
                                case SimpleElementTypes.Unsigned32:
                                case SimpleElementTypes.Unsigned64:
                                    emptyValue = new UIntElement(mMetadata).Empty;
                                    break;

                                case SimpleElementTypes.Signed8:
                                case SimpleElementTypes.Signed16:
                                case SimpleElementTypes.Signed32:
                                case SimpleElementTypes.Signed64:
                                    emptyValue = new IntElement(mMetadata).Empty;
                                    break;
                            }
                            break;
                    }

                    MessageHandler.DebugExit(emptyValue);

                    return emptyValue;
                }
            }

            public SimpleElement(Metadata metadata, int bitWidth) : base(metadata)
            {
                MessageHandler.DebugEntry();

                this.mBitWidth = bitWidth;

                MessageHandler.DebugExit();
            }

            public SimpleElement(Metadata metadata) : this(metadata, 0) { }
        }

        /// <summary>
        /// Handles keys whose metadata is marked IsArray. The metadata describes one item, so each
        /// item is handled by SimpleElement or StructureElement with that same metadata. The array
        /// value is an object[] whose entries are boxed key/value pairs.
        /// </summary>
        private sealed class ArrayElement : BaseElement
        {
            /// <summary>
            /// Formats one item. A simple or enum item starts a new line when forceNewLine is set
            /// or any comment style is on, then writes a space and the value at its type's natural
            /// width. A structure item needs no break, because ComplexOpen starts its own line.
            /// </summary>
            private string Format(KeyValuePair<string, object> value, CommentStyles commentStyle, bool forceNewLine)
            {
                MessageHandler.DebugEntry();

                StringBuilder retVal = new StringBuilder();

                switch (mMetadata.MetadataType)
                {
                    case MetadataTypes.Simple:
                    case MetadataTypes.Enum:
                        if (forceNewLine || (commentStyle != HtfText.CommentStyles.None))
                        {
                            retVal.Append(LineContinuation());
                        }

                        retVal.Append(space);
                        retVal.Append(new SimpleElement(mMetadata, 0).Serialize(value, commentStyle));
                        break;

                    case MetadataTypes.Structure:
                        retVal.Append(new StructureElement(mMetadata).Serialize(value, commentStyle));
                        break;

                    default:
                        MessageHandler.DebugBasicFormat(CultureInfo.InvariantCulture, "Invalid MetadataType\n{0}", mMetadata.MetadataType);
                        break;
                }

                string serializedValue = retVal.ToString();

                MessageHandler.DebugExit(serializedValue);

                return serializedValue;
            }

            /// <summary>
            /// A null value gives blank items, at least one and ArrayMinLength of them if that is
            /// more: with ArrayMinLength 3 and unsigned 8-bit items, three 0x__ entries separated
            /// by commas. Otherwise every entry of the object[] must be a boxed key/value pair.
            /// Without comments, a new line starts every eight items, before items 0, 8, 16 and so
            /// on.
            /// </summary>
            internal override string Serialize(KeyValuePair<string, object> value, CommentStyles commentStyle)
            {
                MessageHandler.DebugEntry();

                StringBuilder retVal = new StringBuilder();

                retVal.Append(ComplexOpen());

                if (value.Value == null)
                {
                    for (int index = 0; index < Math.Max(1, mMetadata.ArrayMinLength); index++)
                    {
                        retVal.Append(Format(value, commentStyle, false));

                        // Commas are counted against ArrayMinLength, so with ArrayMinLength 0 the
                        // single blank item has none after it.
                        if (index < mMetadata.ArrayMinLength - 1)
                        {
                            retVal.Append(comma);
                            retVal.Append(space);
                        }
                    }
                }
                else
                {
                    // The cast needs an object[]; other array types such as int[] make it throw.
                    // Each entry is then unboxed as a key/value pair.
                    object[] myArray = (object[])value.Value;

                    for (int index = 0; index < myArray.Length; index++)
                    {
                        KeyValuePair<string, object> elementValue = (KeyValuePair<string, object>)myArray[index];

                        retVal.Append(Format(elementValue, commentStyle, (index % 8) == 0));

                        if (index < myArray.Length - 1)
                        {
                            retVal.Append(comma);
                            retVal.Append(space);
                        }
                    }
                }

                retVal.Append(ComplexClose());

                string serializedValue = retVal.ToString();

                MessageHandler.DebugExit(serializedValue);

                return serializedValue;
            }

            /// <summary>
            /// Needs outer braces, then takes items one at a time with GetNextElement. "{ 1, 2, 3
            /// }" yields "1" and "2" with more text left, then "3" with nothing left, which ends
            /// the loop. Every item goes through SimpleElement at natural width, and the result is
            /// an object[] of the same shape Serialize reads.
            /// </summary>
            internal override bool Deserialize(string text, out KeyValuePair<string, object> value)
            {
                MessageHandler.DebugEntry();

                MessageHandler.DebugEnhancedFormat(CultureInfo.InvariantCulture, "Parsing {0} from\n'{1}'", mMetadata.Name, text);

                bool bRetVal = true;

                if (RemoveComplexBraces(ref text))
                {
                    List<object> objList = new List<object>();

                    // Braces with nothing between them are an empty array, with no element to parse.
                    bool bDone = (text.Trim().Length == 0);

                    while (!bDone)
                    {
                        string elementText = null;

                        // bDone becomes true when the item just taken is the last one, but that
                        // item is still parsed below.
                        bDone = !GetNextElement(mMetadata, ref text, out elementText);

                        switch (mMetadata.MetadataType)
                        {
                            case MetadataTypes.Simple:
                            case MetadataTypes.Enum:
                            case MetadataTypes.Structure:
                                {
                                    KeyValuePair<string, object> elementValue;

                                    // A failure in any one item makes the whole result false, but
                                    // the item is still added so that positions stay aligned.
                                    // SimpleElement removes a structure's block comments before
                                    // StructureElement splits it into fields.
                                    bRetVal &= new SimpleElement(mMetadata, 0).Deserialize(elementText, out elementValue);

                                    objList.Add(elementValue);
                                }
                                break;

                            default:
                                MessageHandler.DebugBasicFormat(CultureInfo.InvariantCulture, "Invalid MetadataType\n{0}", mMetadata.MetadataType);
                                break;
                        }

                        // GetNextElement leaves the separating comma at the front of the
                        // remainder, and it is dropped here before the next item.
                        text = text.Trim().TrimStart(comma[0]).Trim();
                    }

                    value = new KeyValuePair<string, object>(mMetadata.Name, objList.ToArray());
                }
                else
                {
                    MessageHandler.DebugBasicFormat(CultureInfo.InvariantCulture, "Invalid array format\n{0}", text);

                    bRetVal = false;

                    value = new KeyValuePair<string, object>(mMetadata.Name,
                        new Exception(string.Format(CultureInfo.InvariantCulture, "Invalid array format\n{0}", text)));
                }

                MessageHandler.DebugExit(bRetVal);

                return bRetVal;
            }

            /// <summary>
            /// Returns the empty value of a single item, keyed by the array's own name, not an
            /// array. Serialize treats a null value here as the blank-items case.
            /// </summary>
            internal override KeyValuePair<string, object> Empty
            {
                get
                {
                    MessageHandler.DebugEntry();

                    KeyValuePair<string, object> emptyValue = new KeyValuePair<string, object>(mMetadata.Name, null);

                    switch (mMetadata.MetadataType)
                    {
                        case MetadataTypes.Simple:
                        case MetadataTypes.Enum:
                            emptyValue = new SimpleElement(mMetadata).Empty;
                            break;

                        case MetadataTypes.Structure:
                            emptyValue = new StructureElement(mMetadata).Empty;
                            break;

                        default:
                            MessageHandler.DebugBasicFormat(CultureInfo.InvariantCulture, "Invalid MetadataType\n{0}", mMetadata.MetadataType);
                            break;
                    }

                    MessageHandler.DebugExit(emptyValue);

                    return emptyValue;
                }
            }

            public ArrayElement(Metadata metadata) : base(metadata) { MessageHandler.DebugEntry(); MessageHandler.DebugExit(); }

        }

        /// <summary>
        /// Handles structures. The value is a Dictionary from field name to field value, laid out
        /// in the order of Details.StructFields. Fields may be simple, enum or nested structures.
        /// Parsing goes through Element, which honours each field's IsArray flag and bit width.
        /// </summary>
        private sealed class StructureElement : BaseElement
        {
            /// <summary>
            /// Writes fields by position in StructFields order. When the value is non-null, every
            /// field name must be a key in the dictionary, because the indexer throws
            /// KeyNotFoundException otherwise. A null value writes blanks for every field. Nested
            /// structures recurse with their own braces and indent.
            /// </summary>
            internal override string Serialize(KeyValuePair<string, object> value, CommentStyles commentStyle)
            {
                MessageHandler.DebugEntry();

                StringBuilder retVal = new StringBuilder();

                retVal.Append(ComplexOpen());

                if ((commentStyle & HtfText.CommentStyles.FieldNames) != HtfText.CommentStyles.None)
                {
                    retVal.Append(space);
                    retVal.Append(openingComment);
                    retVal.Append(space);
                    retVal.Append(mMetadata.Name);
                    retVal.Append(space);
                    retVal.Append(closingComment);
                }

                // Metadata without StructFields gives just the braces, and the problem is only
                // logged.
                if (mMetadata.Details.StructFields != null)
                {
                    // A null value stays null here, and every field below then gets a null value
                    // and is written as blanks.
                    Dictionary<string, object> mappedValues = (Dictionary<string, object>)value.Value;

                    for (int index = 0; index < mMetadata.Details.StructFields.Count; index++)
                    {
                        StructField structField = mMetadata.Details.StructFields[index];
                        MessageHandler.DebugEnhancedFormat(CultureInfo.InvariantCulture, "Serializing field '{0}'",
                            structField.MetaData.Name);

                        switch (structField.MetaData.MetadataType)
                        {
                            case MetadataTypes.Simple:
                            case MetadataTypes.Enum:
                                // The first simple field starts a new line inside the brace. Later
                                // fields stay on that line unless comments are on.
                                if (index == 0)
                                {
                                    retVal.Append(LineContinuation());
                                }

                                retVal.Append(space);

                                object theValue = mappedValues != null ? mappedValues[structField.MetaData.Name] : null;

                                KeyValuePair<string, object> valueKV = new KeyValuePair<string, object>(structField.MetaData.Name, theValue);

                                retVal.Append(new SimpleElement(structField.MetaData, structField.ElemBitWidth).Serialize(valueKV, commentStyle));

                                // A comma follows every field except the last, which gets a space
                                // instead so that it does not touch the closing line.
                                if (index < mMetadata.Details.StructFields.Count - 1)
                                {
                                    retVal.Append(comma);
                                }
                                else
                                {
                                    retVal.Append(space);
                                }

                                if ((commentStyle & HtfText.CommentStyles.FieldNames) != HtfText.CommentStyles.None)
                                {
                                    retVal.Append(space);
                                    retVal.Append(openingComment);
                                    retVal.Append(space);
                                    retVal.Append(structField.MetaData.Name);
                                    retVal.Append(space);
                                    retVal.Append(closingComment);
                                    retVal.Append(space);
                                }

                                // With no comment style, all simple fields share one line, as in
                                // 0x01, 0x02. With any style, each field and its name comment sit
                                // on their own line.
                                if ((commentStyle == HtfText.CommentStyles.None)
                                        || (index >= mMetadata.Details.StructFields.Count - 1))
                                {
                                    continue;
                                }

                                retVal.Append(LineContinuation());

                                continue;

                            case MetadataTypes.Structure:
                                // theValue was declared in the case above, and its scope is the
                                // whole switch block, so it is reused here. A non-null field value
                                // must be a Dictionary, or the cast below throws.
                                theValue = mappedValues != null ? mappedValues[structField.MetaData.Name] : null;

                                Dictionary<string, object> nestedMappedValues = (Dictionary<string, object>)theValue;

                                retVal.Append(new StructureElement(structField.MetaData).Serialize(new KeyValuePair<string, object>(structField.MetaData.Name, nestedMappedValues), commentStyle));

                                if (index < mMetadata.Details.StructFields.Count - 1)
                                {
                                    retVal.Append(comma);
                                }

                                if (index >= mMetadata.Details.StructFields.Count - 1)
                                {
                                    continue;
                                }

                                // A following structure field opens with its own line break in
                                // ComplexOpen, so a break is added here only before a simple or
                                // enum field.
                                StructField nextField = mMetadata.Details.StructFields[index+1];

                                if (nextField.MetaData.MetadataType == MetadataTypes.Structure)
                                {
                                    continue;
                                }

                                retVal.Append(LineContinuation());

                                continue;
                        }

                        // Reached only for a field type the switch does not handle, because both
                        // handled cases end in continue.
                        MessageHandler.DebugBasicFormat(CultureInfo.InvariantCulture, "Invalid MetadataType\n{0}", structField.MetaData.MetadataType);
                    }
                }
                else
                {
                    MessageHandler.DebugBasic("Invalid structure metadata - no struct fields");
                }

                retVal.Append(ComplexClose());

                string serializedValue = retVal.ToString();

                MessageHandler.DebugExit(serializedValue);

                return serializedValue;
            }

            /// <summary>
            /// Fields are read by position, not by name: each field in StructFields order takes the
            /// next comma-separated item. Text left after the last field is ignored. If the items
            /// run out, later fields parse an empty text and fail. Any field failure makes the
            /// result false, but the field's value, possibly an Exception, is still stored under
            /// its name.
            /// </summary>
            internal override bool Deserialize(string text, out KeyValuePair<string, object> value)
            {
                MessageHandler.DebugEntry();

                MessageHandler.DebugEnhancedFormat(CultureInfo.InvariantCulture, "Parsing {0} from\n'{1}'", mMetadata.Name, text);

                bool bRetVal = true;

                if (RemoveComplexBraces(ref text))
                {
                    if (mMetadata.Details.StructFields != null)
                    {
                        Dictionary<string, object> mappedValues = new Dictionary<string, object>();

                        foreach (StructField structField in mMetadata.Details.StructFields)
                        {
                            MessageHandler.DebugEnhancedFormat(CultureInfo.InvariantCulture, "Parsing field '{0}'",
                                structField.MetaData.Name);

                            switch (structField.MetaData.MetadataType)
                            {
                                case MetadataTypes.Simple:
                                case MetadataTypes.Enum:
                                case MetadataTypes.Structure:
                                    {
                                        string simpleText;

                                        // The returned flag is not needed here, since the field
                                        // list drives the loop.
                                        GetNextElement(mMetadata, ref text, out simpleText);

                                        KeyValuePair<string, object> elementValue;

                                        // Element honours the field's IsArray flag and its
                                        // ElemBitWidth, so for a 4-bit unsigned field 0xF parses
                                        // as 15, and for a 4-bit signed field it parses as -1.
                                        bRetVal &= new Element(structField).Deserialize(simpleText, out elementValue);

                                        // Add throws ArgumentException on a repeated field name,
                                        // and SimpleElement's catch turns that into an Exception
                                        // value.
                                        mappedValues.Add(structField.MetaData.Name, elementValue.Value);
                                    }
                                    break;

                                default:
                                    MessageHandler.DebugBasicFormat(CultureInfo.InvariantCulture, "Invalid MetadataType\n{0}",
                                        structField.MetaData.MetadataType);
                                    break;
                            }

                            text = text.Trim().TrimStart(comma[0]).Trim();
                        }

                        // The dictionary holds an entry for every handled field, failed ones
                        // included, so Serialize can index it by name.
                        value = new KeyValuePair<string, object>(mMetadata.Name, mappedValues);
                    }
                    else
                    {
                        MessageHandler.DebugBasic("Invalid structure metadata - no struct fields");

                        value = new KeyValuePair<string, object>(mMetadata.Name,
                            new Exception("Invalid structure metadata - no struct fields"));
                    }
                }
                else
                {
                    MessageHandler.DebugBasicFormat(CultureInfo.InvariantCulture, "Invalid structure format\n{0}", text);

                    bRetVal = false;

                    value = new KeyValuePair<string, object>(mMetadata.Name,
                        new Exception(string.Format(CultureInfo.InvariantCulture, "Invalid structure format\n{0}", text)));
                }

                MessageHandler.DebugExit(bRetVal);

                return bRetVal;
            }

            /// <summary>
            /// Builds the dictionary Serialize expects, with each field's empty value taken from
            /// Element, so nested structures get nested dictionaries. Without StructFields the
            /// value is an Exception instead.
            /// </summary>
            internal override KeyValuePair<string, object> Empty
            {
                get
                {
                    MessageHandler.DebugEntry();

                    KeyValuePair<string, object> emptyValue;

                    if (mMetadata.Details.StructFields != null)
                    {
                        Dictionary<string, object> mappedValues = new Dictionary<string, object>();

                        foreach (StructField structField in mMetadata.Details.StructFields)
                        {
                            switch (structField.MetaData.MetadataType)
                            {
                                case MetadataTypes.Simple:
                                case MetadataTypes.Enum:
                                case MetadataTypes.Structure:
                                    {
                                        KeyValuePair<string, object> elementValue = new Element(structField).Empty;

                                        mappedValues.Add(structField.MetaData.Name, elementValue.Value);
                                    }
                                    break;

                                default:
                                    MessageHandler.DebugBasicFormat(CultureInfo.InvariantCulture, "Invalid MetadataType\n{0}",
                                        structField.MetaData.MetadataType);
                                    break;
                            }
                        }

                        emptyValue = new KeyValuePair<string, object>(mMetadata.Name, mappedValues);
                    }
                    else
                    {
                        MessageHandler.DebugBasic("Invalid structure metadata - no struct fields");

                        emptyValue = new KeyValuePair<string, object>(mMetadata.Name,
                            new Exception("Invalid structure metadata - no struct fields"));
                    }

                    MessageHandler.DebugExit(emptyValue);

                    return emptyValue;
                }
            }

            public StructureElement(Metadata metadata) : base(metadata) { }
        }

        /// <summary>
        /// Entry point for a whole value or a single structure field. Arrays go to ArrayElement and
        /// everything else to SimpleElement with this element's bit width. The width is 0, meaning
        /// the type's natural width, when built from metadata, and the field's ElemBitWidth when
        /// built from a StructField.
        /// </summary>
        private sealed class Element : BaseElement
        {
            private readonly int mBitWidth;

            /// <summary>
            /// Structures are sent straight to StructureElement here, while Deserialize always goes
            /// through SimpleElement so that block comments are stripped before parsing.
            /// </summary>
            internal override string Serialize(KeyValuePair<string, object> value, CommentStyles commentStyle)
            {
                MessageHandler.DebugEntry();

                StringBuilder retVal = new StringBuilder();

                if (mMetadata.IsArray)
                {
                    retVal.Append(new ArrayElement(mMetadata).Serialize(value, commentStyle));
                }
                else
                {
                    switch (mMetadata.MetadataType)
                    {
                        case MetadataTypes.Simple:
                        case MetadataTypes.Enum:
                            retVal.Append(new SimpleElement(mMetadata, mBitWidth).Serialize(value, commentStyle));
                            break;

                        case MetadataTypes.Structure:
                            retVal.Append(new StructureElement(mMetadata).Serialize(value, commentStyle));
                            break;

                        default:
                            MessageHandler.DebugBasicFormat(CultureInfo.InvariantCulture, "Invalid MetadataType\n{0}", mMetadata.MetadataType);
                            break;
                    }
                }

                string serializedValue = retVal.ToString();

                MessageHandler.DebugExit(serializedValue);

                return serializedValue;
            }

            internal override bool Deserialize(string text, out KeyValuePair<string, object> value)
            {
                MessageHandler.DebugEntry();

                bool bRetVal = false;

                if (mMetadata.IsArray)
                {
                    bRetVal = new ArrayElement(mMetadata).Deserialize(text, out value);
                }
                else
                {
                    bRetVal = new SimpleElement(mMetadata, mBitWidth).Deserialize(text, out value);
                }

                MessageHandler.DebugExit(bRetVal);

                return bRetVal;
            }

            /// <summary>
            /// Empty values do not depend on width, so none is passed on.
            /// </summary>
            internal override KeyValuePair<string, object> Empty
            {
                get
                {
                    MessageHandler.DebugEntry();

                    KeyValuePair<string, object> emptyValue;

                    if (mMetadata.IsArray)
                    {
                        emptyValue = new ArrayElement(mMetadata).Empty;
                    }
                    else
                    {
                        emptyValue = new SimpleElement(mMetadata).Empty;
                    }

                    MessageHandler.DebugExit(emptyValue);

                    return emptyValue;
                }
            }

            public Element(Metadata metadata) : base(metadata)
            {
                MessageHandler.DebugEntry();

                mBitWidth = 0;

                MessageHandler.DebugExit();
            }

            public Element(StructField structField) : base(structField.MetaData)
            {
                MessageHandler.DebugEntry();

                // A width of 0 in the field still means natural width once SimpleElement sees it.
                mBitWidth = structField.ElemBitWidth;

                MessageHandler.DebugExit();
            }
        }

        /// <summary>
        /// Handles the key part of a line, the name or number before the '='. It does not parse
        /// values: its Deserialize returns false with a default pair, and HtfText.Deserialize calls
        /// Validate instead.
        /// </summary>
        private sealed class KeyID : BaseElement
        {
            /// <summary>
            /// Writes a blank line, a # comment holding the label, and then Name followed by ' = ',
            /// ready for a value. RemoveLineComments removes the # line when such text is read
            /// back.
            /// </summary>
            internal override string Serialize(KeyValuePair<string, object> value, CommentStyles commentStyle)
            {
                MessageHandler.DebugEntry();

                StringBuilder retVal = new StringBuilder();

                retVal.Append(newLine);
                retVal.Append(string.Format(CultureInfo.InvariantCulture, "{0} {1}{2}", lineComment, mMetadata.Label, newLine));
                retVal.Append(string.Format(CultureInfo.InvariantCulture, "{0} = ", mMetadata.Name));

                string serializedValue = retVal.ToString();

                MessageHandler.DebugExit(serializedValue);

                return serializedValue;
            }

            internal override bool Deserialize(string text, out KeyValuePair<string, object> value)
            {
                MessageHandler.DebugEntry();

                value = new KeyValuePair<string,object>();

                MessageHandler.DebugExit(false);

                return false;
            }

            /// <summary>
            /// Splits at the first '=', keeps the key up to any '.', and leaves only the value text
            /// in parserText, whether or not the key matches. A key that starts with a digit is
            /// compared with Psid as an int, and falls back to a name comparison if it does not
            /// parse; other keys are compared with Name ignoring case. "123 = 5" matches Psid 123
            /// and leaves "5", while "12AB = 5" fails to parse and is compared as a name.
            /// </summary>
            internal bool Validate(ref string parserText)
            {
                MessageHandler.DebugEntry();

                MessageHandler.DebugEnhancedFormat(CultureInfo.InvariantCulture, "parserText:\n'{0}'", parserText);

                bool bRetVal = false;

                // Separate key from value data
                int index = parserText.IndexOf("=", 0, StringComparison.OrdinalIgnoreCase);
                // index > 0 also rejects text that starts with '=', which has no key.
                if (index > 0)
                {
                    string keyString = parserText.Substring(0, index).Trim();

                    // Handle possible block PSKEY_DIV_BLOCK_HOST_TOOLS_KEY.HOST_IO
                    int subkeyIndex = keyString.IndexOf(".", 0, StringComparison.OrdinalIgnoreCase);
                    // A key made of a name and a sub-name, such as NAME.SUB, is matched on NAME
                    // alone. A key that starts with a dot is kept whole.
                    if (subkeyIndex > 0)
                    {
                        // Strip block divider
                        keyString = keyString.Substring(0, subkeyIndex).Trim();
                    }

                    // This runs before the match, so on a mismatch the caller's text is already
                    // cut down to the value.
                    parserText = parserText.Substring(index + 1).Trim();

                    {
                        int refID = 0;

                        bRetVal = Char.IsNumber(keyString, 0)
                            ? int.TryParse(keyString, out refID) ? mMetadata.Psid == refID : string.Compare(mMetadata.Name, keyString, StringComparison.OrdinalIgnoreCase) == 0
                            : string.Compare(mMetadata.Name, keyString, StringComparison.OrdinalIgnoreCase) == 0;

                        if (bRetVal)
                        {
                            MessageHandler.DebugEnhancedFormat(CultureInfo.InvariantCulture, "Matched {0} to metadata PSID {1}'",
                                keyString, mMetadata.Psid);
                        }
                        else
                        {
                            MessageHandler.DebugBasicFormat(CultureInfo.InvariantCulture, "Failed to match {0} to metadata PSID {1}'",
                                keyString, mMetadata.Psid);
                        }
                    }
                }
                else
                {
                    MessageHandler.DebugBasic("Failed to find '='");
                }

                MessageHandler.DebugEnhancedFormat(CultureInfo.InvariantCulture, "parserText:\n'{0}'", parserText);

                MessageHandler.DebugExit(bRetVal);

                return bRetVal;
            }

            internal override KeyValuePair<string, object> Empty
            {
                get
                {
                    MessageHandler.DebugEntry();

                    KeyValuePair<string, object> emptyValue = new KeyValuePair<string, object>(mMetadata.Name, null);

                    MessageHandler.DebugExit(emptyValue);

                    return emptyValue;
                }
            }

            public KeyID(Metadata metadata) : base(metadata) { }
        }
    }
}
