// Stand-in for the CAD program's Simulation add-in API (stubs/SolidWorks): called members only, reading the loaded model data file.
namespace SolidWorks.Interop.cosworks
{
    using SolidWorks.Interop.sldworks;

    public interface ICosmosWorks
    {
        CWModelDoc ActiveDoc { get; }
    }

    public class CosmosWorks : ICosmosWorks
    {
        readonly SldWorks swApp;

        public CosmosWorks(SldWorks swApp) { this.swApp = swApp; }

        /// <summary>The Simulation view of the host's active document, or null when no document is open.</summary>
        public CWModelDoc ActiveDoc
        {
            get { ModelDoc2 doc = swApp.ActiveDoc as ModelDoc2; return doc == null || doc.Model == null ? null : new CWModelDoc(doc.Model); }
        }
    }
}
