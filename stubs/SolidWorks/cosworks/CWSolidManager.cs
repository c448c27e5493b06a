// Stand-in for the CAD program's Simulation add-in API (stubs/SolidWorks): called members only, reading the loaded model data file.
namespace SolidWorks.Interop.cosworks
{
    public interface ICWSolidManager
    {
        int ComponentCount { get; }
        object GetComponentAt(int Index, out int ErrorCode);
    }

    /// <summary>The model file's one part, as one component with one body.</summary>
    public class CWSolidManager : ICWSolidManager
    {
        readonly ModelFile model;

        public CWSolidManager(ModelFile model) { this.model = model; }

        /// <summary>
        /// Fixed at 1 in this model, unlike the Simulation API, which gives the number of solid
        /// components in the study.
        /// </summary>
        public int ComponentCount { get { return 1; } }

        public object GetComponentAt(int Index, out int ErrorCode)
        {
            ErrorCode = Index == 0 ? 0 : 1;
            return Index == 0 ? new CWSolidComponent(model) : null;
        }
    }

    public interface ICWSolidComponent
    {
        string ComponentName { get; }
        object GetSolidBodyAt(int Index, out int ErrorCode);
    }

    public class CWSolidComponent : ICWSolidComponent
    {
        readonly ModelFile model;

        public CWSolidComponent(ModelFile model) { this.model = model; }

        public string ComponentName { get { return model.Part; } }

        public object GetSolidBodyAt(int Index, out int ErrorCode)
        {
            ErrorCode = Index == 0 ? 0 : 1;
            return Index == 0 ? new CWSolidBody(model) : null;
        }
    }

    public interface ICWSolidBody
    {
        string SolidBodyName { get; }
        object GetSolidBodyMaterial();
    }

    public class CWSolidBody : ICWSolidBody
    {
        readonly ModelFile model;

        public CWSolidBody(ModelFile model) { this.model = model; }

        public string SolidBodyName { get { return model.Part; } }

        public object GetSolidBodyMaterial() { return new CWMaterial(model); }
    }
}
