/*
 * Builds a three-column picker (luminaire category, dirt environment, cleaning interval) and turns
 * the picks into a whole-number percentage. Each column acts as a single choice, and its current
 * pick is kept as an index or month count in one slot of the shared selected array. Every change
 * handler updates its slot and then calls CalcLDD. CalcLDD looks up the two curve constants for
 * the category and environment, evaluates the exponential decay at the interval in years, and
 * raises FactorSelected. It raises the event only when no slot is -1.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using DevComponents.DotNetBar.Controls;
using DevComponents.DotNetBar;
using DevComponents.DotNetBar.Rendering;
using DevComponents.Editors;
using DevComponents.Editors.Enum;
namespace LightLossFactorForm
{
  public partial class ldd_IndustrialHardCode : UserControl
  {
    #region Events
 
    /// <summary>
    /// Factor is the depreciation value times 100, rounded. Because exp of a non-positive number
    /// lies in (0, 1], it falls between 0 and 100.
    /// </summary>
    public delegate void OnFactorSelect(int Factor);
    public event OnFactorSelect FactorSelected;

    #endregion

    #region Variables
 
    /// <summary>
    /// Set while ManageCheckboxes changes check states in code, so listCleaning_ItemChecked does
    /// not turn those changes into new selections.
    /// </summary>
    private bool suspendEvents = false;
    /// <summary>
    /// Slots are category index, environment index and cleaning interval in months; -1 marks a slot
    /// with nothing picked.
    /// </summary>
    private int[] selected = { -1, -1, -1};
 
    #endregion

    #region Public Methods


    public ldd_IndustrialHardCode()
    {
      InitializeComponent();

      // Each row is the name followed by the Top and Bottom descriptions. The row position becomes
      // the check box tag, so the order must match the columns of the table in GetFactors.
      string[][] categoryData ={ new string[]{"I", "None", "None"}, 
                       new string[]{"II","None or >15% uplight","None / louvers / baffles"},
                       new string[]{"III"," >15% uplight", "None / louvers / baffles"},
                       new string[]{"IV","No aperture", "None / louvers"},
                       new string[]{"V","No aperture", "No apertures"},
                       new string[]{"VI","None or enclosure with no aperture", "No apertures"} };

      // The row order (Medium, Dirty, Very Dirty) gives tags 0 to 2, which select the matching row
      // of the table in GetFactors.
      string[][] environmentData = { new string[]{"Medium", "Noticeable but not heavy", "Some ", "Poorer than average", "Enough to be visible"},
                           new string[]{"Dirty", "Accumulates rapidly","Large amount ", "Only fans or blowers, if any", "High: oil/humidity/static"},
                           new string[]{"Very Dirty", "Constant accumulation", "None excluded", "None", "High"} };

      CategoryItmPnl(categoryData, itemPanel2);
      DirtItmPnl(environmentData, itemPanel3);   


      int[] intervals = new int[] {1, 3, 6, 9, 12, 18, 24, 36, 48 };

      // Overrides the designer's Nonclickable header, so only the rows show.
      listCleaning.HeaderStyle = ColumnHeaderStyle.None;
      
      foreach (int i in intervals)
      {
        ListViewItem lvi = (i == 1) ? new ListViewItem("Every Month") : new ListViewItem(String.Format("{0} Months", i));
        // The tag holds the interval in months and is read back to give the time value in years.
        lvi.Tag = i;
        listCleaning.Items.Add(lvi);
      }      
      
      // With CheckBoxes on, ListView draws state image 0 for unchecked and 1 for checked, so the
      // order of these two Adds matters.
      ImageList imageList = new ImageList();
      imageList.ImageSize = new Size(16, 16);
      imageList.Images.Add(Properties.Resources.unchecked_gray);
      imageList.Images.Add(Properties.Resources.checked_14);
      listCleaning.StateImageList = imageList;
    }

    #endregion

    #region Protected Methods

    /// <summary>
    /// Column 0 of each row becomes a check box tagged with the row index. Columns 1 and 2 become
    /// grey labels placed under it.
    /// </summary>
    protected void CategoryItmPnl(string[][] rows, DevComponents.DotNetBar.ItemPanel itmPnl)
    {
      itmPnl.Items.Clear(); 
      for (int i = 0; i < rows.Length; i++)
      {
        for (int j = 0; j < rows[i].Length; j++)
        {
          if (j == 0)
          {
            CheckBoxItem check = new CheckBoxItem() { Text = rows[i][j], Tag = i };
            check.TextColor = System.Drawing.Color.Black;  
            check.CheckBoxImageChecked = Properties.Resources.checked_14;
            check.CheckBoxImageUnChecked = Properties.Resources.unchecked_gray;
            check.CheckedChanged += chkType_CheckedChanged;
            itmPnl.Items.Add(check);
         }
          else
          {
            LabelItem lbl = new LabelItem() { PaddingRight = 3, ItemAlignment = eItemAlignment.Center, TextAlignment = StringAlignment.Far, Font = new Font("Tahoma", 8.25f), ForeColor = Color.Gray };
            if (j == 1) lbl.Text = String.Format("Top: {0}", rows[i][j]);
            if (j == 2) lbl.Text = String.Format("Bottom: {0}", rows[i][j]);
            itmPnl.Items.Add(lbl);
          }

        }
      }
    }


    /// <summary>
    /// Works like CategoryItmPnl, but here the running counter c supplies the tag, and the four
    /// extra columns become labelled detail lines.
    /// </summary>
    protected void DirtItmPnl(string[][] rows, DevComponents.DotNetBar.ItemPanel itmPnl)
    {
      itmPnl.Items.Clear(); 
      int c = 0;
      foreach (string[] datarow in rows)
      {
        for (int i = 0; i < datarow.Length; i++)
        {
          if (i == 0)
          {
            CheckBoxItem check = new CheckBoxItem() { Text = datarow[i]};
            check.TextColor = System.Drawing.Color.Black;
            check.CheckBoxImageChecked = Properties.Resources.checked_14;
            check.CheckBoxImageUnChecked = Properties.Resources.unchecked_gray;           
            check.CheckedChanged += chkEnvironment_CheckedChanged;
            check.Tag = c;
            itmPnl.Items.Add(check);
          }
          else
          {
            LabelItem lbl = new LabelItem() { PaddingRight = 3, ItemAlignment = eItemAlignment.Center, TextAlignment = StringAlignment.Far, Font = new Font("Tahoma", 8.25f), ForeColor = Color.Gray };
            if (i == 1) lbl.Text = String.Format("Generated Dirt: {0}", datarow[i]);
            if (i == 2) lbl.Text = String.Format("Ambient Dirt: {0}", datarow[i]);
            if (i == 3) lbl.Text = String.Format("Filtration: {0}", datarow[i]);
            if (i == 4) lbl.Text = String.Format("Ahesion: {0}", datarow[i]);
            itmPnl.Items.Add(lbl);
          }

        }
        c++;
      }
    }

    
    
    #endregion

    #region Private Methods


    private void chkType_CheckedChanged(object sender, EventArgs e)
    {
      DevComponents.DotNetBar.CheckBoxItem category = (DevComponents.DotNetBar.CheckBoxItem)sender;

      if (category.Checked)
      {
        // Unchecks at most one other box. That is enough because the boxes are kept to one checked
        // at a time.
        foreach (object item in itemPanel2.Items)
        {
          if (item.GetType() == typeof(DevComponents.DotNetBar.CheckBoxItem))
          {
            DevComponents.DotNetBar.CheckBoxItem chkItem = (DevComponents.DotNetBar.CheckBoxItem)item;
            if (chkItem.Tag.ToString() != category.Tag.ToString() && chkItem.Checked)
            {
              chkItem.Checked = false;
              break;
            }
          }
        }
        // This runs after the loop, so any reset to -1 made while the other box was being
        // unchecked is overwritten by the new pick.
        selected[0] = int.Parse(category.Tag.ToString());
            
      }
      else
      {
        selected[0] = -1;
      }
      CalcLDD();
    }



    private void chkEnvironment_CheckedChanged(object sender, EventArgs e)
    {
      DevComponents.DotNetBar.CheckBoxItem environment = (DevComponents.DotNetBar.CheckBoxItem)sender;

      if (environment.Checked)
      {
        foreach (object item in itemPanel3.Items)
        {
          if (item.GetType() == typeof(DevComponents.DotNetBar.CheckBoxItem))
          {
            DevComponents.DotNetBar.CheckBoxItem chkItem = (DevComponents.DotNetBar.CheckBoxItem)item;
            if (chkItem.Tag.ToString() != environment.Tag.ToString() && chkItem.Checked)
            {
              chkItem.Checked = false;
              break;
            }
          }
        }
        selected[1] = int.Parse(environment.Tag.ToString());
      }
      else
      {
        selected[1] = -1;
      }
      CalcLDD();
    }

    /// <summary>
    /// Raises FactorSelected only once all three slots are set. Example: category I, Medium, 12
    /// months gives a = 0.111, b = 0.69, t = 1, so exp(-0.111 * 1^0.69) ≈ 0.895, reported as 89.
    /// </summary>
    private void CalcLDD()
    {
      bool allSelected = true;
      foreach (int i in selected)
      {
        if (i < 0) allSelected = false;
      }

      if (allSelected) 
        FactorSelected(((int)Math.Round(LDD(GetFactors(selected[0], selected[1]), selected[2] / 12.0) * 100, 0)));
    }

    /// <summary>
    /// Rows 0 to 2 hold the coefficient a for each environment, and row 3 holds the exponent b,
    /// with one column per category. Example: category III (index 2) in a Dirty environment (1)
    /// gives a = 0.184 and b = 0.7.
    /// </summary>
    protected double[] GetFactors(int category, int environment)
    {
      double[][] table = {new double[]{0.111, 0.102, 0.143, 0.216, 0.19, 0.218}, 
                       new double[]{0.162, 0.147, 0.184, 0.314, 0.249, 0.284},
                       new double[]{0.301, 0.188, 0.236, 0.452, 0.352, 0.396},
                       new double[]{0.69, 0.62, 0.7, 0.72, 0.53, 0.88} };
      return new double[] { table[environment][category], table[3][category] };
    }

    /// <summary>
    /// ab[0] is a and ab[1] is b. t is in years, so 18 months becomes 1.5. A larger t or a larger a
    /// gives a smaller result.
    /// </summary>
    protected double LDD(double[] ab, double t)
    {
      return Math.Exp(-ab[0] * Math.Pow(t, ab[1]));
    }
       

  

    private void listCleaning_SelectedIndexChanged(object sender, EventArgs e)
    {
        ManageCheckboxes((ListViewEx)sender);
        CalcLDD();
    }

    /// <summary>
    /// Clears every check, then checks the selected row. With MultiSelect off there is at most one,
    /// so the loop just stores that row's month tag.
    /// </summary>
    void ManageCheckboxes(ListViewEx list)
    {
        suspendEvents = true;
        foreach (var item in list.CheckedItems)
            ((ListViewItem)item).Checked = false;
        foreach (ListViewItem Item in list.SelectedItems)
        {
          Item.Checked = true;
          selected[2] = int.Parse(Item.Tag.ToString());
        }
        // Deselecting the list empties the interval slot, so CalcLDD stays silent until a row is
        // picked again.
        if (list.SelectedItems.Count == 0) selected[2] = -1;

        suspendEvents = false;
    }
    private void listCleaning_ItemChecked(object sender, ItemCheckedEventArgs e)
    {
      // A user tick selects the row, which runs SelectedIndexChanged and then ManageCheckboxes.
      // Unticking a row does not deselect it.
      if (!suspendEvents && e.Item.Checked) e.Item.Selected = true;
    }
    #endregion
  
  }
}
