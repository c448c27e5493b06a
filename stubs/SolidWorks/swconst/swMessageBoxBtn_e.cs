// Stand-in for the CAD host's API (stubs/SolidWorks, one assembly): plain types named as the code uses them (classes partial), called members only, one file a type.
namespace SolidWorks.Interop.swconst
{
    public enum swMessageBoxBtn_e
    {
        swMbAbortRetryIgnore = 1,
        swMbOk = 2,
        swMbOkCancel = 3,
        swMbRetryCancel = 4,
        swMbYesNo = 5,
        swMbYesNoCancel = 6
    }
}
