// Stand-in for the CAD program's Simulation add-in API (stubs/SolidWorks): called members only, reading the loaded model data file.
namespace SolidWorks.Interop.cosworks
{
    public interface ICWMaterial
    {
        string MaterialName { get; }
        double GetPropertyByName(int Units, string PropertyName, out int ErrorCode);
    }

    public class CWMaterial : ICWMaterial
    {
        readonly ModelFile model;

        public CWMaterial(ModelFile model) { this.model = model; }

        public string MaterialName { get { return model.Material; } }

        /// <summary>The property in N/mm² as the model file gives it (the units asked for are not converted); -1 and error 1 when it has none.</summary>
        public double GetPropertyByName(int Units, string PropertyName, out int ErrorCode)
        {
            double value;
            ErrorCode = model.Properties.TryGetValue(PropertyName, out value) ? 0 : 1;
            return ErrorCode == 0 ? value : -1;
        }
    }
}
