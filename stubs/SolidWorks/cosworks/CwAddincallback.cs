// Stand-in for the CAD program's Simulation add-in API (stubs/SolidWorks): called members only, reading the loaded model data file.
namespace SolidWorks.Interop.cosworks
{
    using SolidWorks.Interop.sldworks;

    public interface ICwAddincallback
    {
        CosmosWorks CosmosWorks { get; }
    }

    /// <summary>The Simulation add-in's object, as GetAddInObject hands it out.</summary>
    public class CwAddincallback : ICwAddincallback
    {
        public CosmosWorks CosmosWorks { get; }

        public CwAddincallback(SldWorks swApp) { CosmosWorks = new CosmosWorks(swApp); }
    }
}
