// Stand-in for the CAD host's API (stubs/SolidWorks, one assembly): plain types named as the code uses them (classes partial), called members only, one file a type.
namespace SolidWorks.Interop.sldworks
{
    using System.Collections.Generic;
    using System.IO;
    using System.Linq;
    using SolidWorks.Interop.cosworks;
    using SolidWorks.Interop.swconst;
    using SolidWorks.Interop.swpublished;

    /// <summary>
    /// What the host does for add-ins: opens model data files as documents, loads the Simulation
    /// add-in, keeps each add-in's command manager, menu items and callback object, and the
    /// property manager pages; RunCommand plays the user picking a command.
    /// </summary>
    public partial class SldWorks : ISldWorks
    {
        readonly Dictionary<int, object> callbackObjects = new Dictionary<int, object>();
        public Dictionary<int, CommandManager> CommandManagers { get; } = new Dictionary<int, CommandManager>();
        public List<(int Cookie, string Item, string Callback)> MenuItems { get; } = new List<(int Cookie, string Item, string Callback)>();
        public List<PropertyManagerPage2> Pages { get; } = new List<PropertyManagerPage2>();
        /// <summary>The buttons the user presses on the next message boxes (swMessageBoxResult_e).</summary>
        public Queue<int> Answers { get; } = new Queue<int>();

        public void SendMsgToUser(string Message)
        {
            SendMsgToUser2(Message, (int)swMessageBoxIcon_e.swMbInformation, (int)swMessageBoxBtn_e.swMbOk);
        }

        /// <summary>Opens a model data file (models/*.txt) as the active part document.</summary>
        public ModelDoc2 OpenDoc6(string FileName, int Type, int Options, string Configuration, ref int Errors, ref int Warnings)
        {
            ModelDoc2 doc = new ModelDoc2 { PathName = Path.GetFullPath(FileName), Model = ModelFile.Load(FileName) };
            foreach (string face in doc.Model.Faces.Keys)
                doc.Faces.Add(new Face2 { Name = face, Document = doc });
            ActiveDoc = doc;
            return doc;
        }

        /// <summary>Loads the Simulation add-in: its object under the ProgID of this host's version.</summary>
        public void LoadSimulation()
        {
            AddInObjects["CosmosWorks.CosmosWorks." + (int.Parse(Revision.Split('.')[0]) - 15)] = new CwAddincallback(this);
        }

        /// <summary>The material database files: the .sldmat files beside the active document.</summary>
        public string[] GetMaterialDatabases()
        {
            ModelDoc2 doc = ActiveDoc as ModelDoc2;
            return doc == null ? new string[0] : Directory.GetFiles(Path.GetDirectoryName(doc.PathName), "*.sldmat");
        }

        public bool SetAddinCallbackInfo2(int ModuleHandle, object AddinCallbacks, int Cookie)
        {
            callbackObjects[Cookie] = AddinCallbacks;
            return true;
        }

        public CommandManager GetCommandManager(int Cookie)
        {
            if (!CommandManagers.ContainsKey(Cookie)) CommandManagers[Cookie] = new CommandManager();
            return CommandManagers[Cookie];
        }

        /// <summary>MenuItem is "item@menu".</summary>
        public int AddMenuItem5(int DocumentType, int Cookie, string MenuItem, int Position, string MenuCallback, string MenuEnableMethod, string HintString, object BitmapFilePath)
        {
            MenuItems.Add((Cookie, MenuItem, MenuCallback));
            return MenuItems.Count - 1;
        }

        public bool RemoveMenu(int DocType, string MenuItemString, string CallbackFcnAndModule)
        {
            return MenuItems.RemoveAll(m => m.Item == MenuItemString) > 0;
        }

        public object CreatePropertyManagerPage(string Title, int Options, object Handler, ref int Errors)
        {
            PropertyManagerPage2 page = new PropertyManagerPage2 { Title = Title, Options = Options, Handler = (IPropertyManagerPage2Handler9)Handler };
            Pages.Add(page);
            Errors = (int)swPropertyManagerPageStatus_e.swPropertyManagerPage_Okay;
            return page;
        }

        /// <summary>The user picks a command (its name or callback): the host calls the callback on the add-in's callback object.</summary>
        public bool RunCommand(string name)
        {
            foreach (KeyValuePair<int, CommandManager> manager in CommandManagers)
                foreach ((string Name, string Callback) item in manager.Value.Groups.SelectMany(g => g.Items))
                    if (item.Name == name || item.Callback == name)
                        return Call(manager.Key, item.Callback);
            foreach ((int Cookie, string Item, string Callback) item in MenuItems)
                if (item.Item == name || item.Callback == name)
                    return Call(item.Cookie, item.Callback);
            return false;
        }

        bool Call(int cookie, string callback)
        {
            object addin = callbackObjects[cookie];
            addin.GetType().GetMethod(callback).Invoke(addin, null);
            return true;
        }
    }
}
