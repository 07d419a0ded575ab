/*
 * Shows a relay's load and fixture type in the property grid. Each value is kept in a hidden block
 * attribute on the product insert, which the constructor finds or creates. The properties then
 * read and write that attribute's Value directly.
 */
using IXRARIX.BaseDesigner.Drawing;
using System.ComponentModel;

namespace IXRARIX.BaseDesigner.Information
{
    public class RelayInstanceInfo : InstanceInfo
    {
        private BlockAttribute load;
        private BlockAttribute fixtureType;

        public RelayInstanceInfo(ProductInsert ent, int uid) : base(ent, uid)
        {
            this.load = AssociateAttWithProperty(ent, "RelayLoad");
            this.fixtureType = AssociateAttWithProperty(ent, "RelayFixture");
        }

        [Browsable(true)]
        [DisplayName("Load")]
        [CategoryAttribute("Relay")]
        public string Load
        {
            get { return this.load.Value; }
            set { this.load.Value = value; }
        }

        [Browsable(true)]
        [DisplayName("Fixture Type")]
        [CategoryAttribute("Relay")]
        public string FixtureType
        {
            get { return this.fixtureType.Value; }
            set { this.fixtureType.Value = value; }
        }

        /// <summary>
        /// An existing attribute is reused and a missing one is added with an empty value. Both are
        /// hidden, so the texts are not drawn with the block.
        /// </summary>
        BlockAttribute AssociateAttWithProperty(ProductInsert ent, string AttName)
        {
            if (ent.Attributes.ContainsKey(AttName))
            {
                var a = ent.Attributes[AttName];
                a.Visible = false;
                return a;
            }
            else
            {
                var a = ent.AddAttribute(AttName, "");
                a.Visible = false;
                return a;
            }
        }
    }
}
