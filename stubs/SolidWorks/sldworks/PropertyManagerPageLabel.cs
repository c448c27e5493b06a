// Stand-in for the CAD host's API (stubs/SolidWorks, one assembly): plain types named as the code uses them (classes partial), called members only, one file a type.
namespace SolidWorks.Interop.sldworks
{
    public partial class PropertyManagerPageLabel : PropertyManagerPageControl, IPropertyManagerPageLabel
    {
    }
}
