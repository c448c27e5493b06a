// Stand-in for the CAD host's API (stubs/SolidWorks, one assembly): plain types named as the code uses them (classes partial), called members only, one file a type.
namespace SolidWorks.Interop.sldworks
{
    public partial class PropertyManagerPageSelectionbox : PropertyManagerPageControl, IPropertyManagerPageSelectionbox
    {
        public bool AllowMultipleSelectOfSameEntity { get; set; }
        public short Height { get; set; }
        public int[] Filters { get; set; }

        public bool SetSelectionFilters(object Filters)
        {
            this.Filters = (int[])Filters;
            return true;
        }
    }
}
