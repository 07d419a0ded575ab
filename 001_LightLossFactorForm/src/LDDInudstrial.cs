/*
 * Presents three single-choice tables (luminaire category, dirt environment and cleaning interval)
 * and turns a complete choice into a dirt-depreciation percentage. The constructor fills the lists
 * from fixed row tables and gives them shared check images. Each selection change in any list runs
 * ManageCheckboxes so the checked row follows the selected row, then CalcLDD. CalcLDD reads one
 * checked row per list, looks up two coefficients with GetFactors and evaluates LDD over the
 * interval in years. The result times 100, rounded, is raised through FactorSelected.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;


namespace LightLossFactorForm {
    public partial class LDDInudstrial : UserControl {
        /// <summary>
        /// Handlers receive the factor as a whole percentage, for example 84 for a factor of about
        /// 0.836.
        /// </summary>
        public delegate void OnFactorSelect( int Factor );
        public event OnFactorSelect FactorSelected;

        public delegate void OnIndustrialSelect( bool nonindustrial );
        public event OnIndustrialSelect IndustrialSelected;

        public LDDInudstrial() {


            InitializeComponent();

            // Each inner array fills one row: the first element becomes the item text and the rest
            // become subitems under the columns added below. Row order sets the category index
            // used by GetFactors.
            string[][] categoryRows = 
            {
                new string[] { "I", "None", "None" },
                new string[] { "II", "None or >15% uplight", "None / louvers / baffles" },
                new string[] { "III", " >15% uplight", "None / louvers / baffles" },
                new string[] { "IV", "No aperture", "None / louvers" },
                new string[] { "V", "No aperture", "No apertures" },
                new string[] { "VI", "None or enclosure with no aperture", "No apertures" },
            };

            // Row order here is the environment index, so Medium, Dirty and Very Dirty select
            // coefficient rows 0, 1 and 2 in GetFactors.
            string[][] dirtRows =
            {
                new string[] { "Medium","Noticeable but not heavy", "Some ", "Poorer than average", "Enough to be visible" },
                new string[] { "Dirty", "Accumulates rapidly", "Large amount ", "Only fans or blowers, if any", "High: oil/humidity/static"},
                new string[] { "Very Dirty", "Constant accumulation", "None excluded", "None", "High" }
            };

            int[] cleanMonth = { 1, 3, 6, 9, 12, 18, 24, 36, 48 };

            // The single designer column is replaced by three columns sized for the row data.
            listCategory.Columns.Clear();

            listCategory.Columns.AddRange( new ColumnHeader[] {
                    new ColumnHeader { Text="Type", Width=75 },
                    new ColumnHeader { Text="Top Enclosure", Width=250 },
                    new ColumnHeader { Text="Bottom Enclosure", Width=300 } } );


            foreach( string[] categoryRow in categoryRows ) {
                var item = new ListViewItem( categoryRow );                
                listCategory.Items.Add( item );                    

            }
            listDirt.Columns.Clear();


            listDirt.Columns.AddRange( new ColumnHeader[] {
                    new ColumnHeader { Text="Type", Width=90 },
                    new ColumnHeader { Text="Generated Dirt", Width=160 },
                    new ColumnHeader { Text="Ambient Dirt", Width=115 },
                    new ColumnHeader { Text="Filtration", Width=175 },
                    new ColumnHeader { Text="Adhesion", Width=300 } } );


            foreach( string[] dirtRow in dirtRows ) {                
                var item = new ListViewItem( dirtRow );
                listDirt.Items.Add( item );
                    
            }

            foreach (int months  in cleanMonth ) {
                var item = ( months == 1 ) ? 
                        new ListViewItem( "Every Month" ) 
                        : new ListViewItem( string.Format( "{0} Months", months ) );
                // CalcLDD parses the month count back from Tag, not from the display text, so the
                // label wording does not affect the result.
                item.Tag = months;
                listCleaning.Items.Add( item );
            }


            // With CheckBoxes on, the list shows state image 0 for unchecked and 1 for checked, so
            // the order of the two adds matters.
            var images = new ImageList();
            images.ImageSize = new Size( 16, 16 );
            images.Images.Add( Properties.Resources._unchecked );
            images.Images.Add( Properties.Resources._checked );

            listCategory.StateImageList = images;
            listDirt.StateImageList = images;
            listCleaning.StateImageList = images;
        }

        private void list_SelectedIndexChanged( object sender, EventArgs e ) {
            ManageCheckboxes((DevComponents.DotNetBar.Controls.ListViewEx) sender);
            CalcLDD();
        }

        /// <summary>
        /// Emulates a radio choice: it clears every check, then checks the selected row.
        /// MultiSelect is off, so at most one row ends up checked. A cleared selection leaves the
        /// list with none checked, which stops CalcLDD from reporting.
        /// </summary>
        void ManageCheckboxes( DevComponents.DotNetBar.Controls.ListViewEx list ) {

            foreach(ListViewItem item in list.CheckedItems)
                item.Checked = false;

            foreach(ListViewItem item in list.SelectedItems)
                item.Checked = true;
        }
        
        /// <summary>
        /// Reports only when all three lists have a checked item. Category and environment are
        /// passed as row indexes; the cleaning list passes the month count stored in its Tag,
        /// turned into years.
        /// </summary>
        void CalcLDD() {
            int[] selected = new int[3];
            DevComponents.DotNetBar.Controls.ListViewEx[] lists = {
                listCategory, listDirt, listCleaning
            };
            int count = 0;
           
            for (int l = 0; l < lists.Length; l++) {
                // Only the first checked item is read, and break leaves the inner loop, so count
                // rises at most once per list.
                foreach( var item in lists[l].CheckedItems ) {
                    if (l == 2) {
                        selected[l] = int.Parse(((ListViewItem)item).Tag.ToString());
                        count++;
                    } else {
                        selected[l] = ((ListViewItem)item).Index;
                        count++;
                    }
                    break;
                }
            }

            // Example: category I, Medium and 24 months give coefficients .111 and .69 with t = 2,
            // so LDD = exp(-.111 * 2^.69) ≈ 0.836, reported as 84. Math.Round rounds exact
            // midpoints to the even value here.
            if( count == 3) 
                FactorSelected( (int) Math.Round( LDD( GetFactors( selected[0], selected[1]), selected[2] / 12.0 ) * 100, 0 ) );
        }

        protected double[] GetFactors( int category, int environment ) {
            double[][] factors = {
                new [] { .111, .102, .143, .216, .19, .218 },
                new [] { .162, .147, .184, .314,.249,.284  },
                new [] { .301, .188, .236, .452, .352, .396},
                new [] { .69, .62, .7, .72, .53, .88 }
            };

            return new[]{ factors[environment][category], factors[3][category]};
        }

        protected double LDD( double[] factors, double cleanyears  ) {
            // Computes exp(-A * t^B). At t = 0 the result is 1, and with the positive coefficients
            // from GetFactors it falls as the cleaning years grow, faster for a larger A.
            return Math.Exp( -factors[0] * Math.Pow( cleanyears, factors[1] ) );
        }

        /// <summary>
        /// Does the same work as list_SelectedIndexChanged, but for the category list.
        /// </summary>
        private void listCategory_SelectedIndexChanged( object sender, EventArgs e ) {
            ManageCheckboxes( (DevComponents.DotNetBar.Controls.ListViewEx)sender );
            CalcLDD();
        }
    }
}
