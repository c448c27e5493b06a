/*
 * Shows a vertical column of flat buttons inside a scrolling table panel. The buttons either
 * mirror the pages of an attached TabControl or list names passed in by the caller. Reload
 * rebuilds the buttons, and UsedTabControl takes priority over a name list. In tab mode, a click
 * selects the page whose text matches the button's Tag, and the tab control's SelectedIndexChanged
 * recolours the buttons. In name mode, clicks edit the selected list and raise
 * NamesSelectedChanged, and this control's own handler for that event recolours the buttons.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using System.Drawing;

namespace DalviMex.UI
{
    public class CustomVerticalTabMenu : UserControl
    {
        /// <summary>
        /// Names shown in name mode; Reload stores the caller's list itself rather than a copy.
        /// </summary>
        public List<String> currentNames;
        /// <summary>
        /// Names highlighted in name mode; after changing it from outside, call
        /// OnNamesSelectedChanged so the button colours follow.
        /// </summary>
        public List<String> selected;
        public event EventHandler NamesSelectedChanged;
        public TabControl UsedTabControl { get; set; }
        /// <summary>
        /// Read on every Reload: true shrinks the tab strip to a 0-by-1 item size so only the pages
        /// show.
        /// </summary>
        public bool UsedTabControl_HideTabs { get; set; }

        private System.ComponentModel.IContainer components = null;
        private TableLayoutPanel tableLayoutPanel1;

        /// <summary>
        /// Besides notifying subscribers, this drives the recolouring, because the control
        /// subscribes to its own event on Load.
        /// </summary>
        public void OnNamesSelectedChanged()
        {
            if(NamesSelectedChanged!=null)
                this.NamesSelectedChanged(this, EventArgs.Empty);
        }

        public CustomVerticalTabMenu()
        {
            InitializeComponent();
            currentNames = new List<string>();
            selected = new List<string>();
        }

        /// <summary>
        /// Sets the horizontal range to zero, hides the vertical bar with AutoScroll off, then
        /// turns AutoScroll back on so the panel recomputes its scroll bars.
        /// </summary>
        private void tabMenu_Load(object sender, EventArgs e)
        {
            tableLayoutPanel1.HorizontalScroll.Maximum = 0;
            tableLayoutPanel1.AutoScroll = false;
            tableLayoutPanel1.VerticalScroll.Visible = false;
            tableLayoutPanel1.AutoScroll = true;

            this.NamesSelectedChanged += CustomVerticalTabMenu_NamesSelectedChanged;

            // With no argument only tab mode builds buttons; name mode stays empty until a caller
            // passes a list.
            Reload();
        }

        public void Reload(List<String> listNames = null)
        {
            if (UsedTabControl != null)
            {
                // Removing before adding keeps exactly one subscription however often Reload runs.
                UsedTabControl.SelectedIndexChanged -= UsedTabControl_SelectedIndexChanged;
                UsedTabControl.SelectedIndexChanged += UsedTabControl_SelectedIndexChanged;

                if (UsedTabControl_HideTabs)
                {
                    UsedTabControl.SizeMode = TabSizeMode.Fixed;
                    UsedTabControl.ItemSize = new Size(0, 1);
                    UsedTabControl.Appearance = TabAppearance.FlatButtons;
                }
                else
                {
                    UsedTabControl.SizeMode = TabSizeMode.Normal;
                    UsedTabControl.ItemSize = new Size(68, 25);
                    UsedTabControl.Appearance = TabAppearance.Normal;
                }

                //Load Names
                foreach (Control c in tableLayoutPanel1.Controls.Cast<Control>().ToList()) c.Dispose();
                tableLayoutPanel1.Controls.Clear();
                tableLayoutPanel1.RowStyles.Clear();
                // One row per page plus a trailing row that gets no style and takes the leftover
                // space.
                tableLayoutPanel1.RowCount = UsedTabControl.TabPages.Count + 1;

                foreach (TabPage p in UsedTabControl.TabPages)
                {
                    Button newButton = new Button()
                    {
                        Text = p.Text,
                        Dock = DockStyle.Fill,
                        FlatStyle = FlatStyle.Flat,
                        Margin = new Padding(0, 0, 0, 0),
                        Cursor = Cursors.Hand
                    };

                    newButton.FlatAppearance.BorderSize = 0;
                    // Pages are matched by their text, not by index, here and in the handlers
                    // below.
                    newButton.Tag = p.Text;

                    if (UsedTabControl.SelectedTab != null && UsedTabControl.SelectedTab.Text == p.Text)
                    {
                        newButton.BackColor = Color.FromArgb(185, 19, 55);
                        newButton.ForeColor = Color.White;
                    }

                    newButton.Click += tab_Click;
                    newButton.MouseEnter += Control_MouseEnter;

                    // Each button row is fixed at 30 px, so five pages need 150 px and the panel
                    // scrolls beyond its height.
                    tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 30f));
                    tableLayoutPanel1.Controls.Add(newButton);
                }
            }
            else if (listNames != null)
            {
                currentNames = listNames;

                // Load names
                foreach (Control c in tableLayoutPanel1.Controls.Cast<Control>().ToList()) c.Dispose();
                tableLayoutPanel1.Controls.Clear();
                tableLayoutPanel1.RowStyles.Clear();
                tableLayoutPanel1.RowCount = listNames.Count + 1;

                foreach (String name in currentNames)
                {
                    Button newButton = new Button()
                    {
                        Text = name,
                        Dock = DockStyle.Fill,
                        FlatStyle = FlatStyle.Flat,
                        Margin = new Padding(0, 0, 0, 0),
                        Cursor = Cursors.Hand
                    };

                    newButton.FlatAppearance.BorderSize = 0;
                    newButton.Tag = name;

                    // The selection survives a Reload; names missing from the new list stay in
                    // selected.
                    if (selected.Contains(name))
                    {
                        newButton.BackColor = Color.FromArgb(185, 19, 55);
                        newButton.ForeColor = Color.White;
                    }

                    newButton.Click += name_Click;
                    newButton.MouseEnter += Control_MouseEnter;

                    tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 30f));
                    tableLayoutPanel1.Controls.Add(newButton);
                }
            }
        }

        /// <summary>
        /// Recolours every button against the selected page's text; if no page is selected, the
        /// colours are left as they were.
        /// </summary>
        private void UsedTabControl_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (UsedTabControl != null)
            {
                foreach (Button b in tableLayoutPanel1.Controls)
                {
                    if (UsedTabControl.SelectedTab != null)
                    {
                        if (b.Tag.ToString() == UsedTabControl.SelectedTab.Text)
                        {
                            b.BackColor = Color.FromArgb(185, 19, 55);
                            b.ForeColor = Color.White;
                        }
                        else
                        {
                            b.BackColor = Color.Transparent;
                            b.ForeColor = Color.Black;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Only selects the page; the SelectedIndexChanged handler does the recolouring.
        /// </summary>
        private void tab_Click(object sender, EventArgs e)
        {
            if (UsedTabControl != null)
            {
                foreach (TabPage p in UsedTabControl.TabPages)
                {
                    if (p.Text == ((Button)sender).Tag.ToString())
                        UsedTabControl.SelectedTab = p;
                }
            }

            // Focus can scroll the panel. The getter returns negative offsets while the setter
            // takes positive ones, hence Math.Abs when restoring the saved position.
            Point scrollPos = tableLayoutPanel1.AutoScrollPosition;

            this.Focus();
            tableLayoutPanel1.AutoScrollPosition = new Point(Math.Abs(tableLayoutPanel1.AutoScrollPosition.X), Math.Abs(scrollPos.Y));
        }

        private void CustomVerticalTabMenu_NamesSelectedChanged(object sender, EventArgs e)
        {
            // Acts only in name mode; tab mode recolours on SelectedIndexChanged instead.
            if(UsedTabControl==null && currentNames != null)
            {
                foreach (Button b in tableLayoutPanel1.Controls)
                {
                    if (selected.Contains(b.Tag.ToString()))
                    {
                        b.BackColor = Color.FromArgb(185, 19, 55);
                        b.ForeColor = Color.White;
                    }
                    else
                    {
                        b.BackColor = Color.Transparent;
                        b.ForeColor = Color.Black;
                    }
                }
            }
        }

        /// <summary>
        /// With selected {A}, a plain click on B gives {B} and Ctrl+click on B gives {A,B}.
        /// Ctrl+click on A then gives {B}. A plain click on an already-selected A clears and
        /// re-adds it, leaving {A}.
        /// </summary>
        private void name_Click(object sender, EventArgs e)
        {
            Keys modifierKeys = Control.ModifierKeys;

            foreach (String name in currentNames)
            {
                if (name == ((Button)sender).Tag.ToString())
                {
                    // Only Ctrl alone counts; Ctrl+Shift compares unequal and clears the
                    // selection.
                    if (modifierKeys != Keys.Control)
                        selected.Clear();

                    if (!selected.Contains(name))
                    {
                        selected.Add(name);
                    }
                    else
                    {
                        selected.Remove(name);
                    }
                }
            }

            // Raised after every click, even when the selection did not change.
            OnNamesSelectedChanged();

            Point scrollPos = tableLayoutPanel1.AutoScrollPosition;

            this.Focus();
            tableLayoutPanel1.AutoScrollPosition = new Point(Math.Abs(tableLayoutPanel1.AutoScrollPosition.X), Math.Abs(scrollPos.Y));
        }

        /// <summary>
        /// Hovering takes focus to this control while keeping the current scroll offset, as in the
        /// click handlers.
        /// </summary>
        private void Control_MouseEnter(object sender, EventArgs e)
        {
            Point scrollPos = tableLayoutPanel1.AutoScrollPosition;

            this.Focus();
            tableLayoutPanel1.AutoScrollPosition = new Point(Math.Abs(tableLayoutPanel1.AutoScrollPosition.X), Math.Abs(scrollPos.Y));
        }

        /// <summary>
        /// The table and buttons are child controls, so base.Dispose handles them.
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
        /// Creates a one-column table panel; its three designer rows are replaced the first time
        /// Reload builds buttons.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(CustomVerticalTabMenu));
            this.tableLayoutPanel1 = new TableLayoutPanel();
            this.SuspendLayout();
            // 
            // tableLayoutPanel1
            // 
            this.tableLayoutPanel1.ColumnCount = 1;
            this.tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
            this.tableLayoutPanel1.Dock = DockStyle.Fill;
            this.tableLayoutPanel1.Location = new Point(0, 0);
            this.tableLayoutPanel1.Margin = new Padding(0);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            this.tableLayoutPanel1.RowCount = 4;
            this.tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 30F));
            this.tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 30F));
            this.tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 30F));
            this.tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Percent, 100F));
            this.tableLayoutPanel1.Size = new Size(218, 150);
            this.tableLayoutPanel1.TabIndex = 3;
            // 
            // CustomVerticalTabMenu
            // 
            this.Font = new Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.BackgroundImage = ((Image)(resources.GetObject("$this.BackgroundImage")));
            this.Controls.Add(this.tableLayoutPanel1);
            this.Name = "CustomVerticalTabMenu";
            this.Size = new Size(218, 150);
            this.Load += new EventHandler(this.tabMenu_Load);
            this.ResumeLayout(false);
        }
    }
}
