// Stand-in for the CAD host's API (stubs/SolidWorks, one assembly): plain types named as the code uses them (classes partial), called members only, one file a type.
namespace SolidWorks.Interop.swconst
{
    public enum swAddGroupBoxOptions_e
    {
        swGroupBoxOptions_Checkbox = 1,
        swGroupBoxOptions_Checked = 2,
        swGroupBoxOptions_Visible = 4,
        swGroupBoxOptions_Expanded = 8
    }
}
