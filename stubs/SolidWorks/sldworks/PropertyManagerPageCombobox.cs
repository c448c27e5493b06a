// Stand-in for the CAD host's API (stubs/SolidWorks, one assembly): plain types named as the code uses them (classes partial), called members only, one file a type.
namespace SolidWorks.Interop.sldworks
{
    using System.Collections.Generic;

    public partial class PropertyManagerPageCombobox : PropertyManagerPageControl, IPropertyManagerPageCombobox
    {
        public List<string> Items { get; } = new List<string>();
        public short CurrentSelection { get; set; } = -1;

        public void AddItems(object Texts) { Items.AddRange((string[])Texts); }

        public void Clear()
        {
            Items.Clear();
            CurrentSelection = -1;
        }
    }
}
