/*
 * Builds one key/value record from a section name, an entry name and a raw value text, and keeps
 * it in a form XmlSerializer can read and write. The constructor splits a known leading prefix off
 * the section name and turns the raw value into a kind label plus a decoded value. ParseValue and
 * GetValuePrefix are inverse lookups over the same marker/kind string pairs, and ToString relies
 * on that to put the marker back in front of the value. Hex-list values are cleaned, split on
 * commas and decoded into characters, two bytes per character or one, depending on the format
 * string passed in.
 */
using System;
using System.Xml.Serialization;
using System.Text.RegularExpressions;
using System.Text;


namespace ConfigModel
{
    /// <summary>
    /// The public parameterless constructor and the read/write properties below are what
    /// XmlSerializer needs to rebuild an entry from XML.
    /// </summary>
    [Serializable()]
    public class ConfigEntry
    {

        private String keyPrefix;
        private String rawKey;
        /// <summary>
        /// strippedKey is rawKey with keyPrefix and one following separator removed; the
        /// constructor and the RawKey setter keep the two in step.
        /// </summary>
        private String strippedKey;
        private String section;
        private String value;
        private String valueKind;

        public ConfigEntry()
        {
            this.keyPrefix = "";
            this.rawKey = "";
            this.strippedKey = "";
            this.section = "";
            this.value = "";
            this.valueKind = "";
        }

        /// <summary>
        /// The order matters: strippedKey is first set to the trimmed group and then cut down in
        /// place by ExtractKeyPrefix. The value is then decoded in place by ParseValue, which needs
        /// the format to pick the hex decoding. The group is used as the key and the entry as the
        /// section.
        /// </summary>
        public ConfigEntry(String group, String entry, String value, String format)
        {
            this.rawKey = group.Trim();
            //go through the key stuff and extract
            this.strippedKey = this.rawKey;
            this.keyPrefix = ExtractKeyPrefix(ref strippedKey);
            this.section = entry;
            this.value = value;
            this.valueKind = "";

            //do the value stuff and extract
            string valmod = this.value;
            // valueKind gets the kind label returned by ParseValue, and valmod comes back with its
            // marker removed and its content decoded.
            this.valueKind = ParseValue(ref valmod, format);
            this.value = valmod;
        }

        public override string ToString()
        {
            // The marker put back by GetValuePrefix comes from valueKind, so an entry with an
            // empty or unknown kind is printed with no marker.
            return String.Format(ResourceStrings.StringLookup.GetString(464), this.rawKey, this.section, GetValuePrefix(this.valueKind), this.value);
        }

        [XmlElement("entry", typeof(String))]
        public String Section
        {
            get { return this.section; }
            set { this.section = value; }
        }

        [XmlElement("key", typeof(String))]
        public String RawKey
        {
            get { return this.rawKey; }
            // Setting RawKey recomputes both strippedKey and keyPrefix. If KeyPrefix or
            // StrippedKey is set afterwards, for example by later XML elements, those values
            // overwrite the derived ones.
            set { this.rawKey = value; this.strippedKey = this.rawKey; this.keyPrefix = this.ExtractKeyPrefix(ref this.strippedKey); }
        }

        [XmlElement("root", typeof(String))]
        public String KeyPrefix
        {
            get { return this.keyPrefix; }
            set { this.keyPrefix = value; }
        }

        [XmlElement("type", typeof(String))]
        public String ValueKind
        {
            get { return this.valueKind; }
            set { this.valueKind = value; }
        }

        [XmlElement("value", typeof(String))]
        public String Value
        {
            get { return this.value; }
            set { this.value = value; }
        }

        [XmlElement("strippedKey", typeof(String))]
        public String StrippedKey
        {
            get { return this.strippedKey; }
            set { this.strippedKey = value; }
        }

        /// <summary>
        /// The prefixes are tried in a fixed order and the first match wins. A match removes a
        /// fixed count of leading characters from key, then one more if the separator string
        /// follows, and returns that prefix. If nothing matches, key is left as it is and "" is
        /// returned.
        /// </summary>
        private String ExtractKeyPrefix(ref String key)
        {
            //check for known key prefixes
            String trimmed = key.Trim();
            // The test is made on a trimmed copy, but the cut is made on key itself, so the fixed
            // counts only line up when key has no leading whitespace.
            if (trimmed.StartsWith(ResourceStrings.StringLookup.GetString(498)))
            {
                key = key.Substring(18);
                if (key.StartsWith(ResourceStrings.StringLookup.GetString(538))) key = key.Substring(1);
                return ResourceStrings.StringLookup.GetString(498);
            }
                
            if (trimmed.StartsWith(ResourceStrings.StringLookup.GetString(544)))
            {
                key = key.Substring(17);
                if (key.StartsWith(ResourceStrings.StringLookup.GetString(538))) key = key.Substring(1);
                return ResourceStrings.StringLookup.GetString(544);
            }
            if (trimmed.StartsWith(ResourceStrings.StringLookup.GetString(582)))
            {
                key = key.Substring(10);
                if (key.StartsWith(ResourceStrings.StringLookup.GetString(538))) key = key.Substring(1);
                return ResourceStrings.StringLookup.GetString(582);
            }
            if (trimmed.StartsWith(ResourceStrings.StringLookup.GetString(606)))
            {
                key = key.Substring(19);
                if (key.StartsWith(ResourceStrings.StringLookup.GetString(538))) key = key.Substring(1);
                return ResourceStrings.StringLookup.GetString(606);
            }
            if (trimmed.StartsWith(ResourceStrings.StringLookup.GetString(648)))
            {
                key = key.Substring(17);
                if (key.StartsWith(ResourceStrings.StringLookup.GetString(538))) key = key.Substring(1);
                return ResourceStrings.StringLookup.GetString(648);
            }
            return "";
        }

        /// <summary>
        /// Each branch matches a leading marker, cuts a fixed number of characters (7, 6 or 4) and
        /// returns the kind label for that marker. Text that matches no marker is treated as an
        /// escaped, enclosed string.
        /// </summary>
        private String ParseValue(ref String text, String format)
        {
            if (text.StartsWith(ResourceStrings.StringLookup.GetString(686)))
            {
                text = text.Substring(7);
                return ResourceStrings.StringLookup.GetString(704);
            }
            else if (text.StartsWith(ResourceStrings.StringLookup.GetString(768)))
            {
                text = text.Substring(7);
                return ResourceStrings.StringLookup.GetString(786);
            }
            else if (text.StartsWith(ResourceStrings.StringLookup.GetString(808)))
            {
                //dword
                text = Convert.ToInt32(text.Substring(6), 16).ToString();
                // The dword branch above parses the remaining digits as base 16 and stores them as
                // decimal text. For example "0000000a" becomes "10", and "ffffffff" becomes "-1"
                // because Convert.ToInt32 reads the full 32 bits as signed. Text that is not hex
                // makes Convert throw.
                return ResourceStrings.StringLookup.GetString(824);
            }
            else if (text.StartsWith(ResourceStrings.StringLookup.GetString(846)))
            {
                // Three markers share this path: the pattern matches are removed, the text is
                // split on commas into byte strings, and DecodeHexText turns them into characters.
                // Only the returned kind differs.
                text = CleanHexText(text.Substring(7));
                text = DecodeHexText(text.Split(','), format);
                return ResourceStrings.StringLookup.GetString(864);
            }
            else if (text.StartsWith(ResourceStrings.StringLookup.GetString(892)))
            {
                text = CleanHexText(text.Substring(7));
                text = DecodeHexText(text.Split(','), format);
                return ResourceStrings.StringLookup.GetString(910);
            }
            else if (text.StartsWith(ResourceStrings.StringLookup.GetString(930)))
            {
                text = CleanHexText(text.Substring(7));
                text = DecodeHexText(text.Split(','), format);
                return ResourceStrings.StringLookup.GetString(948);
            }
            else if (text.StartsWith(ResourceStrings.StringLookup.GetString(978)))
            {
                text = text.Substring(7);
                return ResourceStrings.StringLookup.GetString(996);
            }
            else if (text.StartsWith(ResourceStrings.StringLookup.GetString(1016)))
            {
                // This marker is cleaned but not decoded, and one trailing character is dropped if
                // it equals the lookup string.
                text = CleanHexText(text.Substring(4));
                if (text.EndsWith(ResourceStrings.StringLookup.GetString(1028)))
                {
                    text = text.Substring(0, text.Length - 1);
                }
                return ResourceStrings.StringLookup.GetString(1034);
            }
            else
            {
                // Regex.Unescape turns escape sequences into characters and throws
                // ArgumentException on one it does not recognise. The enclosing strings are
                // removed after unescaping.
                text = Regex.Unescape(text);
                text = StripEnclosing(text, ResourceStrings.StringLookup.GetString(392));
                return ResourceStrings.StringLookup.GetString(1058);
            }
        }

        /// <summary>
        /// This reverses ParseValue's mapping from marker to kind. Two of these kinds are never
        /// produced by ParseValue. The fallback kind and any unknown kind both give "", so such
        /// values print with no marker.
        /// </summary>
        private String GetValuePrefix(String kind)
        {
            if (kind == ResourceStrings.StringLookup.GetString(786))
                return ResourceStrings.StringLookup.GetString(768);
            else if (kind == ResourceStrings.StringLookup.GetString(704))
                return ResourceStrings.StringLookup.GetString(686);
            else if (kind == ResourceStrings.StringLookup.GetString(1074))
                return ResourceStrings.StringLookup.GetString(1172);
            else if (kind == ResourceStrings.StringLookup.GetString(1134))
                return ResourceStrings.StringLookup.GetString(1190);
            else if (kind == ResourceStrings.StringLookup.GetString(864))
                return ResourceStrings.StringLookup.GetString(846);
            else if (kind == ResourceStrings.StringLookup.GetString(910))
                return ResourceStrings.StringLookup.GetString(892);
            else if (kind == ResourceStrings.StringLookup.GetString(824))
                return ResourceStrings.StringLookup.GetString(808);
            else if (kind == ResourceStrings.StringLookup.GetString(948))
                return ResourceStrings.StringLookup.GetString(930);
            else if (kind == ResourceStrings.StringLookup.GetString(996))
                return ResourceStrings.StringLookup.GetString(978);
            else if (kind == ResourceStrings.StringLookup.GetString(1034))
                return ResourceStrings.StringLookup.GetString(1016);
            else if (kind == ResourceStrings.StringLookup.GetString(1058))
                return "";
            else
                return "";

        }

        private String StripEnclosing(String text, String enclosing)
        {
            String trimmed = text.Trim();
            if ((trimmed.StartsWith(enclosing)) & (trimmed.EndsWith(enclosing)))
            {
                // Only one character is removed from each end, so the result is right only when
                // the enclosing string is a single character. For example, "\"abc\"" becomes
                // "abc".
                return trimmed.Substring(1, trimmed.Length - 2);
            }

            return trimmed;
        }

        private String StripBrackets(String text)
        {
            String trimmed = text.Trim();
            // Both ends are checked against separate opening and closing strings, and one
            // character is removed from each end on a match.
            if ((trimmed.StartsWith(ResourceStrings.StringLookup.GetString(398))) & (trimmed.EndsWith(ResourceStrings.StringLookup.GetString(404))))
            {
                return trimmed.Substring(1, trimmed.Length - 2);
            }

            return trimmed;

        }

        private String CleanHexText(String text)
        {
            // Every match of the lookup pattern is removed, which leaves only the comma-separated
            // hex bytes for the Split in ParseValue.
            return Regex.Replace(text, ResourceStrings.StringLookup.GetString(1208), String.Empty);
        }

        private String DecodeHexText(String[] hexParts, String format)
        {

            // Input with fewer than two parts decodes to an empty string, so a single byte or an
            // empty list yields "".
            if (hexParts.Length > 1)
            {
                StringBuilder builder = new StringBuilder();
                //build
                if (format == ResourceStrings.StringLookup.GetString(0))
                {
                    // With the default format, bytes are read in little-endian pairs, and the loop
                    // stops two parts early, which skips the last pair. For example,
                    // 41,00,42,00,00,00 gives i=0 "0041" 'A', then i=2 "0042" 'B', and i=4 fails
                    // the test, so the result is "AB".
                    for (int i = 0; i < (hexParts.Length - 2); i += 2)
                    {
                        // The second byte is placed first, so the pair reads as a big-endian
                        // 16-bit hex number for Convert.ToInt32.
                        String pair = hexParts[i + 1] + hexParts[i];
                        //append EOLs for aesthetic purposes only
                        if (pair == ResourceStrings.StringLookup.GetString(1228))
                        {
                            builder.Append(Environment.NewLine);
                        }
                        else
                        {
                            Char pairChar = Convert.ToChar(Convert.ToInt32(pair, 16));
                            builder.Append(pairChar);
                        }
                    }
                }
                else
                {
                    // In the other format each part is one character, and the last part is
                    // skipped. For example, 41,42,00 gives "AB".
                    for (int j = 0; j < (hexParts.Length - 1); j++)
                    {
                        //append EOLs for aesthetic purposes only
                        if (hexParts[j] == ResourceStrings.StringLookup.GetString(1240))
                        {
                            builder.Append(Environment.NewLine);
                        }
                        else
                        {
                            Char partChar = Convert.ToChar(Convert.ToInt32(hexParts[j], 16));
                            builder.Append(partChar);
                        }
                    }
                }

                return builder.ToString();
            }
            else
            {
                return String.Empty;
            }

        }
    }
}
