// Stand-in for the CAD host's API (stubs/SolidWorks, one assembly): plain types named as the code uses them (classes partial), called members only, one file a type.
namespace SolidWorks.Interop.sldworks
{
    public interface IPropertyManagerPageNumberbox
    {
        double Value { get; set; }
        int Style { get; set; }
        int DisplayedUnit { get; set; }
        bool SetRange2(int Units, double Minimum, double Maximum, bool Inclusive, double Increment, double fastIncrement, double slowIncrement);
    }
}
