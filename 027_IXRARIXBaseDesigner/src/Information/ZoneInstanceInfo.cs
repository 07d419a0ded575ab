/*
 * Shows a zone in the property grid by passing each property to one of two objects. The drawing
 * entity gives the area and the outline color, and the Zone passed to SetZone holds the name,
 * load, description, wattage override and line style. Until SetZone is called, the zone getters
 * return empty text, 0 or a new solid line style, and their setters do nothing.
 */
using IXRARIX.BaseDesigner.Drawing;
using System.ComponentModel;
using System.Drawing;

namespace IXRARIX.BaseDesigner.Information
{
    [DisplayName("Zone")]
    public class ZoneInstanceInfo : BaseInstanceInfo
    {
        /// <summary>
        /// Stays null until SetZone is called; every zone-backed property checks it before use.
        /// </summary>
        private Zone aZone;

        public ZoneInstanceInfo(Entity ent) : base(ent)
        {
        }

        public void SetZone(Zone zone)
        {
            aZone = zone;
        }
        
        public override int GetProduct()
        {
            return -1;
        }

        /// <summary>
        /// Returns the id without storing it, so ProductID always reads -1.
        /// </summary>
        public override int SetProduct(int id)
        {
            return id;
        }

        [Browsable(false)]
        [DisplayName("Product")]
        [Editor("combo", "products")]
        public override int ProductID
        {
            get { return GetProduct(); }
            set { SetProduct(value); }
        }

        [Browsable(true)]
        [DisplayName("Load Type")]
        [Description("eg Downlights")]
        public string Load
        {
            get
            {
                return (aZone != null ? aZone.UserLoadDescription : "");
            }
            set
            {
                if (aZone != null)
                    aZone.UserLoadDescription = value;
            }
        }

        [Browsable(true)]
        [DisplayName("Watts Override")]
        [Description("override when luminaires are not placed")]
        public double LoadWatts
        {
            get
            {
                return (aZone != null ? aZone.UserLoadOverride : 0);
            }
            set
            {
                if (aZone != null)
                    aZone.UserLoadOverride = value;
            }
        }

        [Browsable(true)]
        [DisplayName("Area")]
        public double ZoneArea
        {
            // Gives the polygon area only when the entity is a polyline, and -1 otherwise.
            get
            {
                if (Ent != null && Ent is Polyline)
                {
                    return ((Polyline)Ent).PolygonArea();
                }
                else
                    return -1;
            }
        }

        [Browsable(true)]
        [DisplayName("Description")]
        [Description("Daylight, Dimming, TimeClock...")]
        public string Description
        {
            get
            {
                return (aZone != null ? aZone.Description : "");
            }
            set
            {
                if (aZone != null)
                    aZone.Description = value;
            }
        }

        [Browsable(true)]
        [DisplayName("Name")]
        public string Label
        {
            get
            {
                return (aZone != null ? aZone.Label : "");
            }
            set
            {
                if (aZone != null)
                    aZone.Label = value;
            }
        }

        [Browsable(true)]
        [DisplayName("Color")]
        public Color OutlineColor
        {
            get
            {
                return (Ent != null? Ent.Color : Color.Black);
            }
            // The new color goes to both the entity and the zone's highlight color, but the getter
            // reads only the entity's color.
            set
            {
                if (Ent != null)
                    Ent.Color = value;
                if (aZone != null)
                    aZone.HightlightColor = value;
            }
        }

        [Browsable(true)]
        [DisplayName("Line Style")]
        public LineStyle LineStyle
        {
            get
            {
                // With no zone, each read builds a new style object, so changes to it are not
                // kept.
                return (aZone != null ? aZone.LineStyle : new LineStyle(5, LineStyle.openGLStyles.SOLID));
            }
            set
            {
                if (aZone != null)
                    aZone.LineStyle = value;
            }
        }
    }
}
