// Stand-in for the CAD host's API (stubs/SolidWorks, one assembly): plain types named as the code uses them (classes partial), called members only, one file a type.
namespace SolidWorks.Interop.sldworks
{
    public partial class PropertyManagerPageBitmapButton : PropertyManagerPageControl, IPropertyManagerPageBitmapButton
    {
        public string Bitmap { get; set; }

        public bool SetBitmapsByName2(string BitmapOrig, string BitmapMaskOrig)
        {
            Bitmap = BitmapOrig;
            return System.IO.File.Exists(BitmapOrig);
        }
    }
}
