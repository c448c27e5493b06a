using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using DynamicDescriptors;

using IniParser;
using IniParser.Model;
using System.Text;

namespace DalviMex
{
    /// <summary>
    /// A <see cref="Form"/>-derived class
    /// that represents a file's *.Ini (ideally, structured) contents
    /// </summary>
    public partial class FormIniDialog : Form
    {
        /// <summary>
        /// For easy use of <see cref="IniParser"/> engine
        /// - stores a given Ini file.
        /// </summary>
        private IniData ini = null;

        /// <summary>
        /// Path to the corresponding file that has been opened originally.
        /// </summary>
        private string pathIni = string.Empty;

        /// <summary>
        /// Constructs the <see cref="FormIniDialog"/> instance
        /// - taking path to Ini-file as parameter.
        /// </summary>
        /// <param name="iniPath">
        /// </param>
        public FormIniDialog(string iniPath)
        {
            InitializeComponent();
            pathIni = iniPath;
        }

        /// <summary>
        /// Occured when this <see cref="Form"/> has been loaded:
        /// - called from <see cref="Form"/>-derived class.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void FormIniDialog_Load(object sender, EventArgs e)
        {
            //If a missing file was given to the constructor of this class, we'll close it gracefully here:
            if (!File.Exists(pathIni))
            {
                // Closing from Load ends the dialog before it is shown. The same happens for a
                // file without an .ini extension below.
                this.Close();
                return;
            }
            //If the file type is not in fact the .ini (e.g. .txt-file), we won't proceed as well
            if (Path.GetExtension(pathIni).ToLower() != ".ini")
            {
                this.Close();
                return;
            }
            pathLabel.Text = "Настройки (авто-сохраняемый файл) " + pathIni;
            //Our IniParser will load raw source here, and Ini file will be recreated properly,
            //according to an implicit Ini file specification...
            FileIniDataParser iniParser = new FileIniDataParser();
            // An empty spacer writes keys back as "key=value" with no spaces around the equals
            // sign.
            iniParser.Parser.Configuration.AssigmentSpacer = "";
            // The first group is greedy, so only the text from the last semicolon on a line is
            // taken as a comment; anything before it stays part of the value.
            iniParser.Parser.Configuration.CommentRegex = new System.Text.RegularExpressions.Regex("^(.*)(;.*)");
            // The file is read as UTF-8 and written back the same way on save, so the encoding of
            // non-ASCII text is kept.
            ini = iniParser.ReadFile(pathIni, Encoding.UTF8);
            //Those values here should not be changed in any way - we'll rewrite them later:
            Dictionary<string, object> keyValues = new Dictionary<string, object>();
            Dictionary<string, Type> keyTypes = new Dictionary<string, Type>();
            //Here we will hold file's contents and understand which type for each
            //value should be correctly set:
            foreach (SectionData section in ini.Sections)
            {
                foreach (KeyData key in section.Keys)
                {
                    //We give a chance for special Ini-file data blocks
                    //to be selected to not expose their content to this <see cref="PropertyGrid"/>:
                    if (key.KeyName.StartsWith("+"))
                        continue;
                    //The other checkpoint is here:
                    //In our 1st version, we would not allow editing of duplicated
                    //keys - this kind of checkpoint is skipped by <see cref="PropertyGrid"/>.
                    if (!keyValues.ContainsKey(key.KeyName))
                    {
                        //We checking both predominant value types of Ini-file (among others):
                        //No-symbol cased <bool> or <string>:
                        if (key.Value.ToLower().Equals(Boolean.TrueString.ToLower()) || key.Value.ToLower().Equals(Boolean.FalseString.ToLower()))
                        {
                            bool value;
                            // The value was already checked above to be "true" or "false" in any
                            // letter case, so this parse succeeds.
                            Boolean.TryParse(key.Value.ToLower(), out value);
                            // Grid properties are keyed as "section|key", and the loops below and
                            // the change handler split that name on '|'. For example, section
                            // "Main" and key "Debug" give "Main|Debug".
                            keyValues[section.SectionName + "|" + key.KeyName] = value;
                            // This type table is what makes the grid show a checkbox for bool
                            // entries and a text box for everything else.
                            keyTypes[section.SectionName + "|" + key.KeyName] = typeof(bool);
                        }
                        else
                        {
                            // A value of "?" (surrounding spaces ignored) is shown as an empty
                            // string. This changes only what the grid shows; the file keeps "?"
                            // unless the user edits the value.
                            keyValues[section.SectionName + "|" + key.KeyName] = key.Value.Trim() == "?" ? "" : key.Value;
                            keyTypes[section.SectionName + "|" + key.KeyName] = typeof(string);
                        }
                    }
                }
            }

            //Here is the object, which will be used as a reference when a represented Ini-file was changed:
            var data = DynamicDescriptor.CreateFromDictionary(keyValues, keyTypes);
            //Preparing our contents to be shown by <see cref="PropertyGrid"/> (adding comments for each property, for instance):
            DynamicTypeDescriptor dt = (DynamicTypeDescriptor)data;
            foreach (string sectionKeyName in keyValues.Keys)
            {
                // Index 0 is the section, used as the grid category. Index 1 is the key, used as
                // the visible name.
                string[] sectionKeyNameSplit = sectionKeyName.Split(new char[] { '|' });
                dt.GetDynamicProperty(sectionKeyName).SetCategory(sectionKeyNameSplit[0]);
                dt.GetDynamicProperty(sectionKeyName).SetDisplayName(sectionKeyNameSplit[1]);

                //None of our Ini keys/values are readonly:
                dt.GetDynamicProperty(sectionKeyName).SetReadOnly(false);

                //Some hints are added here for our grid to enrich Ini-dialog window:
                SectionData iniSection = ini.Sections.Where(x => x.SectionName.Equals(sectionKeyNameSplit[0])).FirstOrDefault();
                if (iniSection != null)
                {
                    KeyData iniKey = iniSection.Keys.Where(x => x.KeyName.Equals(sectionKeyNameSplit[1])).FirstOrDefault();
                    if (iniKey != null)
                    {
                        // The key's comment lines become the grid description, joined with
                        // newlines.
                        if (iniKey.Comments.Count > 0)
                            dt.GetDynamicProperty(sectionKeyName).SetDescription(string.Join(System.Environment.NewLine, iniKey.Comments));
                    }
                }
            } //end of foreach(string sectionKeyName in keyValues.Keys)
            // The grid is bound only after every property has its category, name and description,
            // so it first appears already grouped.
            propertyGrid1.SelectedObject = dt;
        }

        /// <summary>
        /// We apply all changes in place here,
        /// while waiting for user to ready to save it.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void propertyGrid1_PropertyValueChanged(object sender, PropertyValueChangedEventArgs e)
        {
            // The descriptor name has the form "section|key", set when the grid was built in Load.
            string[] sectionKeyName = e.ChangedItem.PropertyDescriptor.Name.Split(new char[] { '|' });
            SectionData section = ini.Sections.Where(x => x.SectionName.Equals(sectionKeyName[0])).FirstOrDefault();
            if (section != null)
            {
                KeyData key = section.Keys.Where(x => x.KeyName.Equals(sectionKeyName[1])).FirstOrDefault();
                // Edits go straight into the parsed data held in memory, and nothing is written
                // until Save. A bool is stored with its ToString form, so the file gets "True" or
                // "False".
                if (key != null) key.Value = e.ChangedItem.Value.ToString();
            }
        }

        /// <summary>
        /// Just close this <see cref="Form"/> with no changes.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void buttonClose_Click(object sender, EventArgs e)
        {
            this.Close();
        }

        /// <summary>
        /// Apply all changes to a file.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void buttonSave_Click(object sender, EventArgs e)
        {
            try
            {
                FileIniDataParser iniParser = new FileIniDataParser();
                // The whole in-memory data is written back, including hidden "+" keys and
                // comments, because they were never removed from it.
                iniParser.WriteFile(pathIni, ini, Encoding.UTF8);
            }
            catch (Exception ex)
            {
                MessageBox.Show("При записи файла конфигуарции произошла ошибка: " + ex.Message);
            }
            // The dialog closes even when writing fails. After the error message, unsaved edits
            // are lost.
            this.Close();
        }

        /// <summary>
        /// Clean-up resources.
        /// </summary>
        /// <param name="disposing"></param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
    }
}
