// Stand-in for the CAD program's Simulation add-in API (stubs/SolidWorks): called members only, reading the loaded model data file.
namespace SolidWorks.Interop.cosworks
{
    public interface ICWStudyManager
    {
        int ActiveStudy { get; }
        CWStudy GetStudy(int Index);
    }

    public class CWStudyManager : ICWStudyManager
    {
        readonly ModelFile model;

        public CWStudyManager(ModelFile model) { this.model = model; }

        /// <summary>0 for the model's one study, -1 when it has none.</summary>
        public int ActiveStudy { get { return model.Study == null ? -1 : 0; } }

        public CWStudy GetStudy(int Index) { return Index == 0 && model.Study != null ? new CWStudy(model) : null; }
    }
}
