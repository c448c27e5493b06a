// Stand-in for the CAD program's Simulation add-in API (stubs/SolidWorks): called members only, reading the loaded model data file.
namespace SolidWorks.Interop.cosworks
{
    public interface ICWModelDoc
    {
        object StudyManager { get; }
    }

    public class CWModelDoc : ICWModelDoc
    {
        readonly ModelFile model;

        public CWModelDoc(ModelFile model) { this.model = model; }

        public object StudyManager { get { return new CWStudyManager(model); } }
    }
}
