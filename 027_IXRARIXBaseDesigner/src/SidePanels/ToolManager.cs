using System.Collections.Generic;

namespace IXRARIX.BaseDesigner.SidePanels
{
    /// <summary>
    /// Holds the toolbox panel and its groups; the group list starts empty and is filled by
    /// callers.
    /// </summary>
    public class ToolManager
    {
        /// <summary>
        /// A list of ToolGroups in this ToolManager.
        /// The term "ToolGroup" is used interchangeably with "window" or "node"
        /// </summary>
        public List<ToolGroup> ToolGroups = new List<ToolGroup>();

        public BaseToolBoxPanel ToolBoxPanel;

        public ToolManager(BaseToolBoxPanel panel) {
            this.ToolBoxPanel = panel;
        }
     }
}
