// Stand-in for the CAD host's API (stubs/SolidWorks, one assembly): plain types named as the code uses them (classes partial), called members only, one file a type.
namespace SolidWorks.Interop.swconst
{
    public enum swMessageBoxResult_e
    {
        swMbHitAbort = 1,
        swMbHitIgnore = 2,
        swMbHitNo = 3,
        swMbHitOk = 4,
        swMbHitRetry = 5,
        swMbHitYes = 6,
        swMbHitCancel = 7
    }
}
