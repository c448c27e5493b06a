// Stand-in for the CAD host's API (stubs/SolidWorks, one assembly): plain types named as the code uses them (classes partial), called members only, one file a type.
namespace SolidWorks.Interop.sldworks
{
    using System.Collections.Generic;

    /// <summary>The command manager the host gives an add-in: keeps the add-in's command groups.</summary>
    public partial class CommandManager : ICommandManager
    {
        public List<CommandGroup> Groups { get; } = new List<CommandGroup>();

        public CommandGroup CreateCommandGroup2(int UserID, string Title, string ToolTip, string Hint, int Position, bool IgnorePreviousVersion, ref int Errors)
        {
            CommandGroup group = new CommandGroup { UserID = UserID, Title = Title, ToolTip = ToolTip, Hint = Hint };
            Groups.Add(group);
            Errors = 0;
            return group;
        }

        public bool RemoveCommandGroup(int UserID) { return Groups.RemoveAll(g => g.UserID == UserID) > 0; }

        public CommandTab GetCommandTab(int DocumentType, string TabName) { return null; }

        public CommandTab AddCommandTab(int DocumentType, string TabName) { return null; }

        public bool RemoveCommandTab(CommandTab TabToRemove) { return false; }

        public bool GetGroupDataFromRegistry(int UserGroupId, out object UserIDs)
        {
            UserIDs = null;
            return false;
        }
    }
}
