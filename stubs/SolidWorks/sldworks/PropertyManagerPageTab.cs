// Stand-in for the CAD host's API (stubs/SolidWorks, one assembly): plain types named as the code uses them (classes partial), called members only, one file a type.
namespace SolidWorks.Interop.sldworks
{
    /// <summary>A tab of a property manager page; its groups go onto the page under this tab.</summary>
    public partial class PropertyManagerPageTab : IPropertyManagerPageTab
    {
        public int Id { get; set; }
        public string Caption { get; set; }
        public string Bitmap { get; set; }
        public PropertyManagerPage2 Page { get; set; }

        public object AddGroupBox(int ID, string Caption, int Options) { return Page.AddGroup(this, ID, Caption, Options); }
    }
}
