// Stand-in for the CAD host's API (stubs/SolidWorks, one assembly): plain types named as the code uses them (classes partial), called members only, one file a type.
namespace SolidWorks.Interop.sldworks
{
    using System.Collections.Generic;

    /// <summary>A drawing sheet: its size in meters, its scale Scale1:Scale2 and its views (the first is the sheet's own).</summary>
    public partial class Sheet
    {
        public string Name { get; set; }
        public double Width { get; set; }
        public double Height { get; set; }
        public double Scale1 { get; set; } = 1;
        public double Scale2 { get; set; } = 1;
        public DrawingDoc Document { get; set; }
        public List<View> Views { get; } = new List<View>();

        public dynamic GetProperties() { return GetProperties2(); }

        /// <summary>Paper size, template, scale 1, scale 2, first angle, width, height, custom property view.</summary>
        public dynamic GetProperties2() { return new double[] { 0, 0, Scale1, Scale2, 0, Width, Height, 0 }; }
    }
}
