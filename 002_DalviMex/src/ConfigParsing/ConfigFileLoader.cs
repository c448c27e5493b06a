/*
 * Reads a text file, picks one of two format strings by matching a regex against the whole text,
 * and builds a two-level dictionary from section name to entry name to ConfigEntry. Load drives
 * the steps: DetectFormat, then ParseSections, which uses SplitByPattern once over the whole text
 * for headers and once per header body for entries. A ConfigEntry is then built for each entry
 * using the detected format. Parse failures are wrapped in new exceptions whose messages come from
 * the resource lookup, with the original kept as the inner exception.
 */
using System;
using System.IO;
using System.Collections.Generic;
using System.Text;
using System.Text.RegularExpressions; 
using ConfigModel;  //to properties class


namespace ConfigParsing
{
    /// <summary>
    /// The path constructor loads at once, so its I/O and parse exceptions come out of the
    /// constructor. The parameterless one needs SetFilePath and then Load.
    /// </summary>
    class ConfigFileLoader
    {
        //file path
        private String filePath;
        private String fileName;

        //format detected from file
        private String format;
        //master file text
        private String fileText;
        //List Of keys and sublists
        private Dictionary<String, Dictionary<String, ConfigEntry>> sections;

        //return file path
        public String GetFilePath() { return filePath; }
        /// <summary>
        /// fileName is derived here and in the path constructor, so filePath and fileName only stay
        /// in step when the path is set through these members.
        /// </summary>
        public void SetFilePath(String path) { filePath = path; fileName = Path.GetFileName(filePath); }
        public String GetFileName() {return fileName; }

        //return full list
        public Dictionary<String, Dictionary<String, ConfigEntry>> GetSections() { return this.sections; }

        //return format
        public String GetFormat() { return format; }
        //set
        public void SetFormat(String value) { this.format = value; }

        //ctor
        public ConfigFileLoader()
        {
            filePath = "";
            fileName = "";
            // The default format stays in place if the file is missing, because DetectFormat only
            // runs when Load finds the file.
            this.format = ResourceStrings.StringLookup.GetString(0);
            this.sections = new Dictionary<string, Dictionary<string, ConfigEntry>>();
        }

        public ConfigFileLoader(String path)
        {
            filePath = path;
            fileName = Path.GetFileName(filePath);
            this.format = ResourceStrings.StringLookup.GetString(0);
            this.sections = new Dictionary<string, Dictionary<string, ConfigEntry>>();
            //load file
            Load();
        }

        /// <summary>
        /// A missing file is not an error: nothing is read and sections stays as it was. sections
        /// is never cleared, so a second Load on the same instance adds the same section names
        /// again and Dictionary.Add throws an ArgumentException, which is not wrapped.
        /// </summary>
        public void Load()
        {
            Dictionary<String, Dictionary<String, String>> dictSectionToEntries = null;

            if (File.Exists(this.filePath))
            {
                //read from file
                this.fileText = File.ReadAllText(this.filePath);

                //detect format
                format = DetectFormat();

                //parse text
                try
                {
                    // ParseSections already wraps its own failures, so an error caught here comes
                    // out two exceptions deep.
                    dictSectionToEntries = ParseSections();
                }
                catch (Exception e1)
                {
                    throw new Exception(ResourceStrings.StringLookup.GetString(12),e1);
                }

                if (dictSectionToEntries == null) { throw new Exception(ResourceStrings.StringLookup.GetString(62)); }
                //build structure
                foreach (KeyValuePair<String, Dictionary<String, String>> section in dictSectionToEntries)
                {
                    //header title
                    Dictionary<String, ConfigEntry> entries = new Dictionary<String, ConfigEntry>();
                    //create the KVP-class
                    foreach (KeyValuePair<String, String> entry in section.Value)
                    {
                        try
                        {
                            // format must already be detected at this point, because ConfigEntry
                            // uses it to decode hex values. Each entry's failure is reported with
                            // its key/value pair.
                            entries.Add(entry.Key, new ConfigEntry(section.Key, entry.Key, entry.Value, format));
                        }
                        catch (Exception e2)
                        {
                            throw new Exception(String.Format(ResourceStrings.StringLookup.GetString(136), entry), e2);
                        }
                        
                    }

                    sections.Add(section.Key, entries);
                }
            }
        }

        private Dictionary<String, Dictionary<String, String>> ParseSections()
        {

            Dictionary<String, Dictionary<String, String>> sections = new Dictionary<String, Dictionary<String, String>>();

            try
            {
                // Headers are found across the whole file with their brackets stripped. Each
                // header's body is the text up to the next header, and that body is then split
                // into entries without stripping brackets.
                Dictionary<String, String> headers = SplitByPattern(ResourceStrings.StringLookup.GetString(222), fileText, true);
                foreach (KeyValuePair<String, String> header in headers)
                {
                    Dictionary<String, String> entries = SplitByPattern(ResourceStrings.StringLookup.GetString(260), header.Value, false);
                    sections.Add(header.Key, entries);
                }
            }
            catch (Exception e3)
            {
                throw new Exception(ResourceStrings.StringLookup.GetString(294),e3);
            }

            return sections;
        }

        private Dictionary<String, String> SplitByPattern(String pattern, String text, bool stripBrackets)
        {
            MatchCollection matches;
            // With Multiline, ^ and $ match at every line break, so the patterns can anchor to
            // individual lines. Text before the first match belongs to no group and is dropped.
            matches = Regex.Matches(text, pattern, RegexOptions.Multiline);
            int bodyStart = 0;
            int bodyLength = 0;
            Dictionary<String, String> dictGroups = new Dictionary<String, String>();

            foreach (Match match in matches)
            {

                try {
                    //trim
                    String name = match.Value;

                    //trim end of line
                    while (name.EndsWith(ResourceStrings.StringLookup.GetString(372)))
                    {
                        // The trailing lookup string is removed two characters at a time, so it is
                        // assumed to be two characters long.
                        name = name.Substring(0, name.Length - 2);
                    }
                    //trim trailing char
                    if (name.EndsWith(ResourceStrings.StringLookup.GetString(380)))
                    {
                        name = name.Substring(0, name.Length - 1);
                    }

                    //trim brackets
                    if (stripBrackets) name = StripBrackets(name);

                    //trim quotes
                    if (name == ResourceStrings.StringLookup.GetString(386))
                    {
                        // A name equal to this lookup string is stored as the empty name rather
                        // than being stripped.
                        name = "";
                    }
                    else
                    {
                        name = StripEnclosing(name, ResourceStrings.StringLookup.GetString(392));
                    }



                    // For example, with a match at index 0 of length 5 and the next match at index
                    // 20, the body is text from 5 to 20, 15 characters long. The last match runs
                    // to the end of the text.
                    bodyStart = match.Index + match.Length;

                    Match nextMatch = match.NextMatch();
                    bodyLength = (nextMatch.Success ? nextMatch.Index : text.Length) - bodyStart;

                    //trim
                    String body = text.Substring(bodyStart, bodyLength);

                    while (body.EndsWith(ResourceStrings.StringLookup.GetString(372)))
                    {
                        body = body.Substring(0, body.Length - 2);
                    }

                    // A repeated name makes Dictionary.Add throw; the catch below wraps that with
                    // the matched text.
                    dictGroups.Add(name, body);
                }
                catch(Exception e4)
                {
                    throw new Exception(String.Format(ResourceStrings.StringLookup.GetString(136), match.Value),e4);
                }

            }

            return dictGroups;
        }

        //strip enclosing characters
        private String StripEnclosing(String text, String enclosing)
        {
            // Same logic as ConfigEntry.StripEnclosing: one character is removed from each end
            // when both ends match.
            String trimmed = text.Trim();
            if ((trimmed.StartsWith(enclosing)) & (trimmed.EndsWith(enclosing)))
            {
                return trimmed.Substring(1, trimmed.Length - 2);
            }

            return trimmed;
        }

        private String StripBrackets(String text)
        {
            String trimmed = text.Trim();
            if ((trimmed.StartsWith(ResourceStrings.StringLookup.GetString(398))) & (trimmed.EndsWith(ResourceStrings.StringLookup.GetString(404))))
            {
                return trimmed.Substring(1, trimmed.Length - 2);
            }

            return trimmed;

        }

        private String DetectFormat()
        {
            // Singleline lets . match line breaks, so the pattern can span the whole file. A match
            // selects the alternate format; otherwise the default that ConfigEntry decodes as
            // two-byte pairs is returned.
            if (Regex.IsMatch(this.fileText, ResourceStrings.StringLookup.GetString(410), RegexOptions.IgnoreCase | RegexOptions.Singleline))
            {
                return ResourceStrings.StringLookup.GetString(452);
            }

            return ResourceStrings.StringLookup.GetString(0);
        }

    }
}
