// Stand-in for the CAD host's API (stubs/SolidWorks, one assembly): plain types named as the code uses them (classes partial), called members only, one file a type.
namespace SolidWorks.Interop.sldworks
{
    /// <summary>A selectable thing of a document.</summary>
    public partial class Entity
    {
        public ModelDoc2 Document { get; set; }

        /// <summary>Adds the entity to the document's selection (Append false clears it first).</summary>
        public bool Select2(bool Append, int Mark)
        {
            if (!Append) Document.Selected.Clear();
            Document.Selected.Add(this);
            return true;
        }
    }
}
