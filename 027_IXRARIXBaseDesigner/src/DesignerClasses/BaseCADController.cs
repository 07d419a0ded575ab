/*
 * Base for CAD file import and export. The virtual import overloads return null and export returns
 * false unless a subclass overrides them. UpdateStatus forwards progress text to subscribers of
 * UpdateStatusChanged.
 */
using IXRARIX.BaseDesigner.Drawing;
using IXRARIX.BaseDesigner.EntityManager;
using IXRARIX.Project;
using System.Collections.Generic;

namespace IXRARIX.BaseDesigner.DesignerClasses
{
    public class BaseCADController
    {
        public delegate void UpdateStatusChangedHandler(string msg);

        public IXRARIX.Project.Project project;

        public BaseCADController(IXRARIX.Project.Project project)
        {
            this.project = project;
        }

        public virtual void UpdateStatus(string message)
        {
            // With no subscribers the event field is null, so invoking it unchecked would throw.
            if (UpdateStatusChanged != null)
            {
                UpdateStatusChanged(message);
            }
        }

        public virtual List<Entity> ImportCADFile(string cadFilename, EntityManager.EntityManager entityManager,BaseDesigner hostDesigner)
        {
            return null;
        }

        /// <summary>
        /// Returns a whole manager rather than adding entities to an existing one; the base version
        /// returns null.
        /// </summary>
        public virtual EntityManager.EntityManager ImportCADFile(string cadFilename, string scratchDirectory, double scaleFactor)
        {
            return null;
        }

        public virtual bool ExportCADFile(string cadFilename, EntityManager.EntityManager entityManager,BaseDesigner hostDesigner)
        {
            return false;
        }

        public event UpdateStatusChangedHandler UpdateStatusChanged;
    }
}
