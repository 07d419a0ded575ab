/*
 * Base display controller whose SetContext does nothing, so subclasses override it to receive the
 * designer.
 */
using IXRARIX.BaseDesigner.Drawing;
using IXRARIX.BaseDesigner.EntityManager;
using IXRARIX.Project;

namespace IXRARIX.BaseDesigner.DesignerClasses
{
    public class BaseDisplayController
    {
        public BaseDisplayController(){ }

        public virtual void SetContext(BaseDesigner designer)
        {
            
        }
    }
}
