/*
 * Drives the library's forms and custom controls on Env's UI thread. These are an INI editor that
 * writes edits back to its file, a message form answered by a dialog watcher, a toolbar, a
 * vertical tab menu and an image button. Events that would need real mouse input are raised by
 * invoking the controls' protected handlers.
 */
using System;
using System.Drawing;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using DalviMex.UI;
using Xunit;

namespace DalviMex.Tests
{
    public class FormsTests
    {
        /// <summary>
        /// Invokes a protected handler such as OnClick by name with empty event arguments, so the
        /// control's event fires without a mouse. A name not found on the control's type makes the
        /// call throw.
        /// </summary>
        private static void Raise(Control control, string method)
        {
            control.GetType().GetMethod(method, BindingFlags.Instance | BindingFlags.NonPublic).Invoke(control, new object[] { EventArgs.Empty });
        }

        [Fact]
        public void IniDialog_EditSave()
        {
            string file = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".ini");
            // The comment line above a key becomes that key's description in the grid.
            File.WriteAllText(file, "[Main]\n;the part's name\nName=Shaft\nDebug=false\n");
            Env.Ui(() =>
            {
                FormIniDialog form = new FormIniDialog(file);
                // Show and DoEvents let the grid build its items before they are read.
                form.Show();
                Application.DoEvents();
                PropertyGrid grid = Env.Find<PropertyGrid>(form);
                GridItem item = grid.SelectedGridItem;
                while (item.Parent != null) item = item.Parent;
                // The walk climbs from the selected item to the root, whose children are the
                // categories holding the entries. Each entry is named by its section and key
                // joined by a bar.
                foreach (GridItem category in item.GridItems)
                    foreach (GridItem entry in category.GridItems)
                        if (entry.PropertyDescriptor.Name == "Main|Name")
                        {
                            Assert.Equal("the part's name", entry.PropertyDescriptor.Description);
                            entry.PropertyDescriptor.SetValue(grid.SelectedObject, "Hub");
                            // Setting a value through the descriptor raises no grid event, so the
                            // change handler is invoked by hand with the old value "Shaft".
                            typeof(PropertyGrid).GetMethod("OnPropertyValueChanged", BindingFlags.Instance | BindingFlags.NonPublic)
                                .Invoke(grid, new object[] { new PropertyValueChangedEventArgs(entry, "Shaft") });
                        }
                ((Button)typeof(FormIniDialog).GetField("buttonSave", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(form)).PerformClick();
                // Saving also closes and disposes the form.
                Assert.True(form.IsDisposed);
            });
            Assert.Contains("Name=Hub", File.ReadAllText(file));
            // The key that was not edited is written back unchanged.
            Assert.Contains("Debug=false", File.ReadAllText(file));
        }

        [Fact]
        public void MessageForm_AnswerAndCheckbox()
        {
            Env.Ui(() =>
            {
                // The watcher clicks the Yes button of the dialog that ShowDialog opens on this
                // thread.
                Env.AnswerDialogs(dialog => Env.Find<Button>(dialog, b => b.DialogResult == DialogResult.Yes).PerformClick());
                MessageForm form = new MessageForm("Title", "Text", true, true, MessageBoxButtons.YesNo);
                // ShowDialog returns the result of the clicked button.
                Assert.Equal(DialogResult.Yes, form.ShowDialog());
                Assert.Equal("Text", form.MessageText);
                Assert.True(form.CheckboxChecked);
            });
        }

        [Fact]
        public void FormTemplateWithToolbar()
        {
            Env.Ui(() =>
            {
                FormTemplate form = new FormTemplate();
                CustomFormToolbar toolbar = new CustomFormToolbar { UsedForm = form };
                form.Controls.Add(toolbar);
                form.Show();
                Application.DoEvents();
                // The toolbar's third control closes the form given as UsedForm, which the test
                // sees as the form being disposed.
                Raise(toolbar.Controls[2], "OnClick");
                Assert.True(form.IsDisposed);
            });
        }

        [Fact]
        public void VerticalTabMenu()
        {
            Env.Ui(() =>
            {
                Form form = new Form();
                TabControl tabs = new TabControl();
                tabs.TabPages.Add("Static");
                tabs.TabPages.Add("Fatigue");
                CustomVerticalTabMenu menu = new CustomVerticalTabMenu { UsedTabControl = tabs, Dock = DockStyle.Left };
                form.Controls.Add(tabs);
                form.Controls.Add(menu);
                form.Show();
                Application.DoEvents();
                // The menu builds one button per tab page, labelled with the page's text, and a
                // click selects that page.
                Env.Find<Button>(menu, b => b.Text == "Fatigue").PerformClick();
                Assert.Equal("Fatigue", tabs.SelectedTab.Text);
                // The chosen button is highlighted in that colour.
                Assert.Equal(Color.FromArgb(185, 19, 55), Env.Find<Button>(menu, b => b.Text == "Fatigue").BackColor);

                // Without a tab control, Reload takes the button labels from the list, and a click
                // records the label in selected in place of switching a tab.
                menu.UsedTabControl = null;
                menu.Reload(new System.Collections.Generic.List<string> { "A", "B" });
                Env.Find<Button>(menu, b => b.Text == "B").PerformClick();
                Assert.Equal(new[] { "B" }, menu.selected);
                form.Close();
            });
        }

        [Fact]
        public void ImageButton()
        {
            Env.Ui(() =>
            {
                Bitmap normal = new Bitmap(12, 12), hover = new Bitmap(12, 12);
                CustomImageButton button = new CustomImageButton { ImageNormal = normal, ImageHover = hover, Image = normal };
                Form form = new Form();
                form.Controls.Add(button);
                form.Show();
                // Hovering shows ImageHover and leaving restores ImageNormal, both as the very
                // same Bitmap instances.
                Raise(button, "OnMouseHover");
                Assert.Same(hover, button.Image);
                Raise(button, "OnMouseLeave");
                Assert.Same(normal, button.Image);
                form.Close();
            });
        }
    }
}
