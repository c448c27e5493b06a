// Stand-in for the CAD host's API (stubs/SolidWorks, one assembly): plain types named as the code uses them (classes partial), called members only, one file a type.
namespace SolidWorks.Interop.sldworks
{
    /// <summary>A control on a property manager page: what the add-in created and the state a caller sets.</summary>
    public partial class PropertyManagerPageControl : IPropertyManagerPageControl
    {
        public int Id { get; set; }
        public short ControlType { get; set; }
        public string Caption { get; set; }
        public string Tip { get; set; }
        public bool Visible { get; set; }
        public bool Enabled { get; set; }
        public short Left { get; set; }
        public short Top { get; set; }
        public short Width { get; set; }
    }
}
