// Stand-in for the CAD host's API (stubs/SolidWorks, one assembly): plain types named as the code uses them (classes partial), called members only, one file a type.
namespace SolidWorks.Interop.sldworks
{
    using System.Collections.Generic;

    /// <summary>A command group (menu and toolbar) of an add-in and its command items (name and callback method).</summary>
    public partial class CommandGroup : ICommandGroup
    {
        public int UserID { get; set; }
        public string Title { get; set; }
        public string ToolTip { get; set; }
        public string Hint { get; set; }
        public bool Active { get; set; }
        public List<(string Name, string Callback)> Items { get; } = new List<(string Name, string Callback)>();
        public string LargeMainIcon { get; set; }
        public string LargeIconList { get; set; }
        public string SmallMainIcon { get; set; }
        public string SmallIconList { get; set; }
        public object MainIconList { get; set; }
        public object IconList { get; set; }
        public bool HasMenu { get; set; }
        public bool HasToolbar { get; set; }

        public int AddCommandItem2(string Name, int Position, string HintString, string ToolTip, int ImageListIndex, string CallbackFunction, string EnableMethod, int UserID, int MenuTBOption)
        {
            Items.Add((Name, CallbackFunction));
            return Items.Count - 1;
        }

        /// <summary>The command id of an item is its index here.</summary>
        public int this[int CommandIndex] { get { return CommandIndex; } }

        public bool Activate()
        {
            Active = true;
            return true;
        }
    }
}
