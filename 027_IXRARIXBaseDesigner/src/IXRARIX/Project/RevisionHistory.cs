/*
 * Keeps a project's list of revision entries, each with a numeric ID, a letter code derived from
 * that ID, a timestamp, an author and a summary. New entries come from AddHistory or
 * AppendHistoryStateDuringSave, which both take the next ID and the current user from the owning
 * project, so the project reference must be set first. Entries can be edited or removed by ID,
 * cleared, and written to or read back from a small XML file of revision elements. The current
 * revision is whichever entry sits last in the list.
 */
namespace IXRARIX.Project
{
    using System;
    using System.Drawing.Design;
    using System.Xml;
    using System.Collections.Generic;
    using System.Linq;
    using IXRARIX.Common;




    [Serializable]
    public class RevisionHistory
    {
        /// <summary>
        /// Marked NonSerialized, so a binary-deserialized history comes back with this null, and it
        /// must be reassigned before any method that reads the project's properties or History.
        /// </summary>
        [NonSerialized]
        public Project project;
        public List<RevisionItem> Revisions { get; set; }
         
        public RevisionHistory(Project myProject)
        {
            this.project = myProject;
            this.Revisions = new List<RevisionItem>();
        }
        /// <summary>
        /// Leaves both project and Revisions null; Open assigns a fresh list, but the add, remove
        /// and update methods still need project set.
        /// </summary>
        public RevisionHistory()
        {
        }

        
        public void AddHistory(string summary)
        {

            RevisionItem RevisionItem = new RevisionItem();
            // The ID is one more than the highest existing ID, so IDs stay unique after a removal.
            RevisionItem.ID = this.Revisions.Count > 0 ? this.Revisions.Max(r => r.ID) + 1 : 0;
            // The letter code is computed once here; later gaps in the IDs from removals never
            // renumber existing entries.
            RevisionItem.Rev = this.GetRevFromID(RevisionItem.ID);
            RevisionItem.Date = System.DateTime.Now;
            RevisionItem.By = this.project.Properties.CurrentUser;
            RevisionItem.Summary = summary;
            this.Revisions.Add(RevisionItem);
        }

        /// <summary>
        /// Stamps the creator and creation time only when CreatedBy is empty, as on a first save or
        /// after ClearHistory, then records a "File Saved" entry built the same way as in
        /// AddHistory.
        /// </summary>
        public void AppendHistoryStateDuringSave()
        {
            if (string.IsNullOrEmpty(this.project.Properties.CreatedBy))
            {
                this.project.Properties.CreatedBy = this.project.Properties.CurrentUser;
                this.project.Properties.Created = System.DateTime.Now;
                this.project.Properties.CreatedBy = this.project.Properties.CreatedBy;
            }
            RevisionItem RevisionItem = new RevisionItem();

            RevisionItem.ID = this.Revisions.Count > 0 ? this.Revisions.Max(r => r.ID) + 1 : 0;
            RevisionItem.Rev = this.GetRevFromID(RevisionItem.ID);
            RevisionItem.Date = System.DateTime.Now;
            RevisionItem.By = this.project.Properties.CurrentUser;
            RevisionItem.Summary = "File Saved";
            this.Revisions.Add(RevisionItem);
        }

        /// <summary>
        /// Returns the Rev of the last list entry, or "A" on an empty list, which matches the code
        /// the first entry (ID 0) will receive.
        /// </summary>
        public string GetCurrentRev()
        {
            if (this.Revisions.Count > 0)
            {
                return this.Revisions[this.Revisions.Count-1].Rev;
            }
            else
                return "A";
        }

        /// <summary>
        /// Returns null on an empty list, so callers must check before reading fields.
        /// </summary>
        public RevisionItem GetCurrentRevisionItem()
        {
            if (this.Revisions.Count > 0)
            {
                return this.Revisions.Last();
            }
            else
                return null ;
        }


        /// <summary>
        /// Works on the list reached through the project's History; an id with no match leaves it
        /// unchanged.
        /// </summary>
        public void RemoveRevision(int id)
        {
            foreach (RevisionItem RevisionItem in this.project.History.Revisions)
            {
                if (RevisionItem.ID == id)
                { 
                    this.project.History.Revisions.Remove(RevisionItem);
                    // Stopping right after Remove is required, because continuing a foreach over a
                    // List that was just modified throws InvalidOperationException.
                    break;
                }
            }
        }

        public void UpdateSummary(int id, string summary)
        {
            foreach (RevisionItem RevisionItem in this.project.History.Revisions)
            {
                if (RevisionItem.ID == id)
                { 
                    RevisionItem.Summary = summary;
                    break;
                }
            }
        }

        /// <summary>
        /// Overwrites Rev, By and Summary of the first entry with a matching ID and returns it, or
        /// returns null when none matches.
        /// </summary>
        public RevisionItem UpdateSummary(int id, string rev, string date , string by , string summary)
        {
            foreach (RevisionItem RevisionItem in this.project.History.Revisions)
            {
                if (RevisionItem.ID == id)
                {
                    RevisionItem.Rev = rev;
                    RevisionItem.By = by;
                    RevisionItem.Summary = summary;
                    System.DateTime resultdate = new System.DateTime();
                    // The date string is parsed with the current culture; if parsing fails the
                    // entry keeps its old Date while the other fields are still changed.
                    if (System.DateTime.TryParse(date, out resultdate))
                    {
                        RevisionItem.Date = resultdate;
                    }
                    return RevisionItem;
                }
            }
            return null;
        }

        /// <summary>
        /// Writes revisionhistory, then revisions, then one revision element per entry in list
        /// order, the layout Open reads back.
        /// </summary>
        public void Save(string fileName)
        {
            using (XmlWriter writer = XmlWriter.Create(fileName))
            {
                writer.WriteStartDocument();

                writer.WriteStartElement("revisionhistory");
                writer.WriteStartElement("revisions");
                foreach (RevisionItem RevisionItem in this.Revisions)
                {
                    writer.WriteStartElement("revision");
                    writer.WriteElementString("id", RevisionItem.ID.ToString());
                    writer.WriteElementString("rev", RevisionItem.Rev);
                    // Only the long date form is written, so the time of day is not stored in the
                    // file.
                    writer.WriteElementString("date", RevisionItem.Date.ToLongDateString());
                    writer.WriteElementString("by", RevisionItem.By);
                    writer.WriteElementString("summary", RevisionItem.Summary);
                    writer.WriteEndElement();
                }

                writer.WriteEndElement();

                writer.WriteEndElement();
                writer.WriteEndDocument();
            }
        }
        public void Open(string fileName)
        {
            // Replacing the list before the existence check means a missing file yields an empty
            // history.
            this.Revisions = new List<RevisionItem>();
            if (System.IO.File.Exists(fileName))
            {
                XmlDocument document = new XmlDocument();
                // With no resolver, Load does not fetch external DTDs or entities.
                document.XmlResolver = null;
                document.Load(fileName);
                XmlElement results = (XmlElement)document.SelectSingleNode("//revisionhistory");
                XmlNodeList xmlNodeList = XMLHelper.GetChildNode(results, "revisions").ChildNodes;
                // Every child node of revisions is read as one revision, in file order, each field
                // taken from its named child element.
                foreach (XmlNode childNode in xmlNodeList)
                {
                    RevisionItem RevisionItem = new RevisionItem();
                    RevisionItem.ID = XMLHelper.GetIntFromChildNode(childNode, "id");
                    RevisionItem.Rev = XMLHelper.GetStringFromChildNode(childNode, "rev");
                    RevisionItem.Date = XMLHelper.GetDateFromChildNode(childNode, "date");
                    RevisionItem.By = XMLHelper.GetStringFromChildNode(childNode, "by");
                    RevisionItem.Summary = XMLHelper.GetStringFromChildNode(childNode, "summary");
                    this.Revisions.Add(RevisionItem);
                }

            }
        }
        //重置
        public void ClearHistory()//重置
        {
            // Emptying CreatedBy makes the next AppendHistoryStateDuringSave restamp the creator
            // and creation time.
            project.Properties.CreatedBy = "";
            project.Properties.Created = System.DateTime.Now;
            Revisions.Clear();
        }
        /// <summary>
        /// Recursive: an id of 26 or more splits into a prefix from id/26-1 and a last letter from
        /// id%26; for example 52 gives 1 and 0, so "B" then "A", making "BA".
        /// </summary>
        protected string GetRevFromID(int id)
        {
            // Maps an entry index to letters: 0 gives "A", 1 gives "B", 25 gives "Z", 26 gives "AA",
            // 27 gives "AB". An id below 0 gives an empty string.
            if (id >= 26)
                return GetRevFromID(id / 26 - 1) + GetRevFromID(id % 26);
            string text = "";
            int num = 0;
            int letterCode = 65;
            // Steps letterCode through the codes of A to Z while num counts up from 0, so the
            // letter appended is the one at position id.
            while (letterCode <= 90)
            {
                if (num == id)
                {
                    text += ((char)letterCode).ToString();
                    break;
                }
                letterCode++;
                num++;
            }
            return text;
        }
        [Serializable]
        public class RevisionItem
        {
            /// <summary>
            /// Unique within a history as long as entries are added through AddHistory or
            /// AppendHistoryStateDuringSave; Rev is derived from it when the entry is created.
            /// </summary>
            public int ID;
            public string Rev;
            public string By;
            public System.DateTime Date;
            public string Summary;
            public RevisionItem()
            {
            }
        }
        #region
        /// <summary>
        /// Property grid editor; the Modal edit style makes the grid show an ellipsis button that
        /// calls EditValue.
        /// </summary>
        internal class ChangeHistoryUITypeEditor : UITypeEditor
        {
            public override System.Drawing.Design.UITypeEditorEditStyle GetEditStyle(System.ComponentModel.ITypeDescriptorContext context)
            {
                return System.Drawing.Design.UITypeEditorEditStyle.Modal;
            }
            public override object EditValue(System.ComponentModel.ITypeDescriptorContext context, IServiceProvider provider, object value)
            {
                return "B";
            }
        }
        #endregion

    }
}
