// Stand-in for the CAD host's API (stubs/SolidWorks, one assembly): plain types named as the code uses them (classes partial), called members only, one file a type.
namespace SolidWorks.Interop.sldworks
{
    using System.Collections.Generic;
    using SolidWorks.Interop.swconst;
    using SolidWorks.Interop.swpublished;

    /// <summary>
    /// A property manager page: keeps the tabs, groups and controls the add-in creates. A caller (the
    /// stand-in host, a test) plays the user: sets control values, presses buttons and closes the
    /// page; the page then calls the add-in's handler as the host does.
    /// </summary>
    public partial class PropertyManagerPage2 : IPropertyManagerPage2
    {
        public string Title { get; set; }
        public int Options { get; set; }
        public IPropertyManagerPage2Handler9 Handler { get; set; }
        public bool Visible { get; set; }
        public List<PropertyManagerPageTab> Tabs { get; } = new List<PropertyManagerPageTab>();
        public List<PropertyManagerPageGroup> Groups { get; } = new List<PropertyManagerPageGroup>();
        public Dictionary<int, PropertyManagerPageControl> Controls { get; } = new Dictionary<int, PropertyManagerPageControl>();

        public object AddGroupBox(int ID, string Caption, int Options) { return AddGroup(null, ID, Caption, Options); }

        public PropertyManagerPageTab AddTab(int ID, string Caption, string Bitmap, int Options)
        {
            PropertyManagerPageTab tab = new PropertyManagerPageTab { Id = ID, Caption = Caption, Bitmap = Bitmap, Page = this };
            Tabs.Add(tab);
            return tab;
        }

        public PropertyManagerPageGroup AddGroup(PropertyManagerPageTab tab, int ID, string Caption, int Options)
        {
            PropertyManagerPageGroup group = new PropertyManagerPageGroup { Id = ID, Caption = Caption, Tab = tab, Page = this,
                Expanded = (Options & (int)swAddGroupBoxOptions_e.swGroupBoxOptions_Expanded) != 0,
                Checked = (Options & (int)swAddGroupBoxOptions_e.swGroupBoxOptions_Checked) != 0 };
            Groups.Add(group);
            return group;
        }

        public int Show2(int Options)
        {
            Visible = true;
            return 0;
        }

        public bool SetFocus(int ID) { return true; }

        /// <summary>The user presses a button.</summary>
        public void PressButton(int id) { Handler.OnButtonPress(id); }

        /// <summary>The user ticks or clears a checkbox.</summary>
        public void Check(int id, bool value)
        {
            ((PropertyManagerPageCheckbox)Controls[id]).Checked = value;
            Handler.OnCheckboxCheck(id, value);
        }

        /// <summary>The user picks an item of a combo box.</summary>
        public void SelectItem(int id, int item)
        {
            ((PropertyManagerPageCombobox)Controls[id]).CurrentSelection = (short)item;
            Handler.OnComboboxSelectionChanged(id, item);
        }

        /// <summary>The user closes the page with OK or Cancel.</summary>
        public void Close(bool okay)
        {
            Visible = false;
            Handler.OnClose((int)(okay ? swPropertyManagerPageCloseReasons_e.swPropertyManagerPageClose_Okay : swPropertyManagerPageCloseReasons_e.swPropertyManagerPageClose_Cancel));
            Handler.AfterClose();
        }
    }
}
