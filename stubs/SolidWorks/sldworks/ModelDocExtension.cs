// Stand-in for the CAD host's API (stubs/SolidWorks, one assembly): plain types named as the code uses them (classes partial), called members only, one file a type.
namespace SolidWorks.Interop.sldworks
{
    using System.Linq;

    /// <summary>Further document functions: selection by name and type, deleting the selection.</summary>
    public partial class ModelDocExtension
    {
        public ModelDoc2 Document { get; set; }

        /// <summary>Selects the drawing view of that name (Type "DRAWINGVIEW"); nothing else is selected by name here.</summary>
        public bool SelectByID2(string Name, string Type, double X, double Y, double Z, bool Append, int Mark, object Callout, int SelectOption)
        {
            View view = Type == "DRAWINGVIEW" ? Document.Views.FirstOrDefault(v => v.Name == Name) : null;
            return view != null && Document.Select(view, Append);
        }

        public bool DeleteSelection2(int Options) { return Document.DeleteSelected(); }
    }
}
