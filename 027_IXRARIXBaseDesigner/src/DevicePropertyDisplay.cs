/*
 * Collects a product's connectivity, luminaire, relay and riser property sets into one object
 * whose four public properties carry Browsable and DisplayName attributes, for display in a
 * property grid. The constructor asks the product for each set by its type and assigns only what
 * comes back non-null.
 */
using IXRARIX.BaseDesigner.Products;
using System.ComponentModel;

namespace IXRARIX.BaseDesigner
{
    public class DevicePropertyDisplay
    {
        /// <summary>
        /// A set the product lacks gives null, so its assignment is skipped and that property stays
        /// at its default null; a product with only relay data ends up with just Relay filled.
        /// </summary>
        public DevicePropertyDisplay(Information.Product prod)
        {
            var conn = prod.GetProperty<ConnectivityProperties>();
            if (conn != null)
            {
                this.Connectivity = conn;
            }

            var lum = prod.GetProperty<LuminaireProperties>();
            if (lum != null)
            {
                this.Luminaire = lum;
            }

            var rel = prod.GetProperty<RelayProperties>();
            if (rel != null)
            {
                this.Relay = rel;
            }

            var ris = prod.GetProperty<RiserAttributeSetProperties>();
            if (ris != null)
            {
                this.Riser = ris;
            }
        }

        [Browsable(true), DisplayName("Connectivity")]
        public ConnectivityProperties Connectivity { get; set; }

        [Browsable(true), DisplayName("Luminaire")]
        public LuminaireProperties Luminaire { get; set; }

        [Browsable(true), DisplayName("Relay")]
        public RelayProperties Relay { get; set; }

        [Browsable(true), DisplayName("Riser")]
        public RiserAttributeSetProperties Riser { get; set; }
    }
}
