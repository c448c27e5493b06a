// Stand-in for the CAD host's API (stubs/SolidWorks, one assembly): plain types named as the code uses them (classes partial), called members only, one file a type.
namespace SolidWorks.Interop.swconst
{
    public enum swPropertyManagerPageControlType_e
    {
        swControlType_Label = 1,
        swControlType_Checkbox = 2,
        swControlType_Textbox = 5,
        swControlType_Combobox = 7,
        swControlType_Numberbox = 8,
        swControlType_Selectionbox = 9,
        swControlType_BitmapButton = 11
    }
}
