// Stand-in for the CAD host's API (stubs/SolidWorks, one assembly): plain types named as the code uses them (classes partial), called members only, one file a type.
namespace SolidWorks.Interop.sldworks
{
    public partial class PropertyManagerPageNumberbox : PropertyManagerPageControl, IPropertyManagerPageNumberbox
    {
        public double Value { get; set; }
        public int Style { get; set; }
        public int DisplayedUnit { get; set; }
        public double Minimum { get; set; }
        public double Maximum { get; set; }

        public bool SetRange2(int Units, double Minimum, double Maximum, bool Inclusive, double Increment, double fastIncrement, double slowIncrement)
        {
            this.Minimum = Minimum;
            this.Maximum = Maximum;
            return true;
        }
    }
}
