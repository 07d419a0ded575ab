/*
 * Builds the property-grid wrappers for selected drawing entities. The static GetInfo classifies
 * an entity in a fixed order. It asks the entity manager for a product instance, then for a
 * connection, and then asks the project's zone manager for a zone outlined by the entity. The
 * first match is wrapped in a product, wire or zone info object filled from the project. The
 * wrapper keeps the original entity in Ent, and Layer and ProductID read and write through it,
 * ProductID by way of the subclasses' GetProduct and SetProduct.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using IXRARIX.BaseDesigner.Drawing;
using IXRARIX.Project;
using System.Drawing;
using IXRARIX.BaseDesigner.EntityManager;

namespace IXRARIX.BaseDesigner.Information
{
    /// <summary>
    /// This is the container for the information that is displayed in the properties grid when a product is selected and used to modify its properties
    /// </summary>
    public abstract class BaseInstanceInfo : Entity
    {
        public BaseInstanceInfo(Entity ent) : base(ent.ID)
        {
            Ent = ent;
            Layer = ent.Layer;
        }
        public Entity Ent;
        [Browsable(false)]
        public Color Color { get; set; }
        [Browsable(true)]
        [Editor("combo", "layers")]
        [Category("LAYER")]
        public new int Layer
        {
            get
            {
                return Ent.Layer;
            }
            set
            {
                Ent.Layer = value;
            }
        }
        [Browsable(true)]
        [DisplayName("Product")]
        [Category("Product")]
        [Editor("combo", "products")]
        public virtual int ProductID
        {
            get
            {
                return GetProduct();
            }
            set
            {
                // The int returned by SetProduct is discarded here.
                SetProduct(value);
            }
        }
        public Entity GetEntity()
        {
            return Ent;
        }


        public override void Move(Vector3 distance)
        {

        }

        public override void Scale(Vector3 basepoint, double xScale, double yScale)
        {

        }

        public override void Rotate(Vector3 rotateAbout, double degreeAngle)
        {

        }

        public abstract int GetProduct();
        public abstract int SetProduct(int id);

        public static BaseInstanceInfo GetInfo(Project.Project project, EntityManager.EntityManager mgr, int drawingID, Entity ent)
        {
            Entity c = null;
            Entity conn = null;
            Zone zone = null;
            c = mgr.GetProductInstance(ent.ID);
            if (c == null)
            {
                conn = mgr.GetConnectionEnt(ent.ID);
            }
            if (c == null && conn == null)
            {
                zone = project.ZoneManager.GetZoneFromOutline(ent, drawingID);
            }
            if (c != null)//construct product info
            {
                ProductInsert pi = (ProductInsert)c;
                Product p = project.ProductSchedule.GetProduct(pi.ProductID);
                int displayID = project.DisplayIDManager.GetID(drawingID, ent.ID);
                InstanceInfo info = null;

                // The relay test comes first, so a product with both relay and panel properties
                // gets RelayInstanceInfo. A panel info also needs a catalog starting with "npanel"
                // in any case, so "NPANEL 4" matches. A product missing from the schedule (p null)
                // gets a plain InstanceInfo.
                if (p != null && p.HasRelayProperty() == true)//probably a nlsp
                {
                    info = new RelayInstanceInfo(pi, displayID);
                }
                else if (p != null && p.HasPanelProperty() == true && p.Catalog.ToLowerInvariant().StartsWith("npanel"))
                {
                    info = new PanelInstanceInfo(pi, displayID);
                }
                else
                {
                    info = new InstanceInfo(pi, displayID);
                }

                // A product found among the project's connections is marked connected; otherwise
                // isConnected is not touched here.
                info.Node = project.Connections.FindProductConnection(c.ID, drawingID);
                if (info.Node != null)
                {
                    info.isConnected = true;
                }
                info.InZones = project.ZoneManager.GetProductZone(pi, drawingID);
                return info;
            }
            else if (conn != null)
            {
                // A connection entity yields info only if it is a Spline whose ConnectionID
                // resolves to a node. Any other case drops to the final return null.
                if (conn != null && conn is Spline)
                {
                    Spline spline = (Spline)conn;
                    WireInstanceInfo info = new WireInstanceInfo(spline);
                    info.Node = project.Connections.FindConnectionByID(spline.ConnectionID);
                    if (info.Node != null)
                    {
                        info.SetConnectedNames(project.ProductSchedule);
                        return info;
                    }
                }
            }
            else if (zone != null)
            {
                ZoneInstanceInfo info = new ZoneInstanceInfo(ent);
                info.SetZone(zone);
                return info;
            }
            return null;
        }

        /// <summary>
        /// Returns null as soon as one entity yields no info, so a mixed selection gives null
        /// rather than a shorter array. An empty list gives an empty array.
        /// </summary>
        public static BaseInstanceInfo[] GetInfo(Project.Project project, EntityManager.EntityManager mgr, int drawingID, IList<Entity> ents)
        {
            List<BaseInstanceInfo> rets = new List<BaseInstanceInfo>();
            foreach (Entity e in ents)
            {
                BaseInstanceInfo instanceInfo = GetInfo(project, mgr, drawingID, e);
                if (instanceInfo != null)
                {
                    rets.Add(instanceInfo);
                }
                else
                {
                    return null;
                }
            }
            return rets.ToArray();
        }
    }
}
