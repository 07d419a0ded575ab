/*
 * Holds the state of one open project: the list of Design spaces, each with its own designers,
 * plus project-wide managers for products, connections, zones, SOO data, display IDs and
 * favorites, and the shared UI and controllers. SaveProject and OpenProject first build a protobuf
 * RuntimeTypeModel by registering each manager's meta info, then write or read one .bin file per
 * manager under the scratch directory. On open, a missing file yields a freshly constructed
 * manager, and most loaded managers get their back-reference to this project re-set. The utility
 * methods walk Designs and their Designers to find, refresh, reconfigure or count them. Print
 * packets are Design entries flagged isPrintPacket, and Update and ApplyUserSettings share the
 * isUpdating flag.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using System.IO;
using ProtoBuf;
using ProtoBuf.Meta;

using IXRARIX.Common;
using IXRARIX.BaseDesigner;
using IXRARIX.BaseDesigner.Commands;
using IXRARIX.BaseDesigner.DesignerClasses;
using IXRARIX.BaseDesigner.EntityManager;
using IXRARIX.BaseDesigner.SidePanels;
using IXRARIX.BaseDesigner.ScheduleDesigner;
using IXRARIX.BaseDesigner.Information;
using IXRARIX.BaseDesigner.GridDesigner;

namespace IXRARIX.Project
{
    [Serializable]
    public class Project
    {
        // Event declaration
        #region Event Declaration
        public delegate void SpacePropsChangedHandler(Design space);
        /// <summary>
        /// Raised only through RaiseSpacePropsChanged; subscribers receive the Design whose
        /// properties changed.
        /// </summary>
        public event SpacePropsChangedHandler OnSpacePropsChanged;
        #endregion

        #region Class Variables
        public int CurrentVersion = 1;
        /// <summary>
        /// CreateID draws every ID from this one instance, so all IDs come from a single sequence.
        /// </summary>
        protected Random cRandom = new Random();                //This is here to avoid instatiating a new random which tend to repeat in tight loops
        /// <summary>
        /// Keyed by a string name and holding raw native handles rather than managed Cursor
        /// objects.
        /// </summary>
        public Dictionary<string, System.IntPtr> Cursors = new System.Collections.Generic.Dictionary<string, System.IntPtr>();
        #endregion

        #region Propertires
        public Form MDIForm { get; set; }
        public IXRARIX.BaseDesigner.BaseDesigner ActiveDesigner;
        public IXRARIX.BaseDesigner.BaseDesigner PreviousDesigner;

        /// <summary>
        /// Not set by the constructor; ApplyUserSettings passes this same object to every designer,
        /// so it must be assigned first.
        /// </summary>
        public ApplicationSettings settings;
        public AppUIController UI;
        public BaseCADController CADController;
        public BaseDisplayController DisplayController;
        public RevisionHistory History;
        public IXRARIX.Print.PrintSettings DefaultPrintSettings;          //added to default printing to a the printer.
        public ProjectProperties Properties;             //This is new since we are making this a top level class

        /// <summary>
        /// May be null: SaveProject checks it before saving, while ApplyUserSettings calls it
        /// directly and so needs it set.
        /// </summary>
        public BaseToolBoxPanel ProductToolBox;

        /// <summary>
        /// Not created by the constructor, yet Update, ApplyUserSettings and
        /// Properties_PropertiesChanging all dereference it, and ListOfAllDesigners adds it to its
        /// result.
        /// </summary>
        public ProjectDesigner ProjectDesigner;
        public BaseScheduleDesigner ScheduleDesigner;
        public Connection Connections;
        public ZoneController ZoneManager;
        /// <summary>
        /// Only created in OpenProject, while SaveProject calls it without a null check, so a
        /// project must be opened before it is saved.
        /// </summary>
        public FavoritesManager FavManager;
        public UniqueDisplayID DisplayIDManager;

        public SOODataManager SOOManager;
        public BaseGridDesigner SOODesigner;

        public BaseGridDesigner RoomDesigner;

        public bool IsClosing;
        /// <summary>
        /// Re-entry guard shared by Update and ApplyUserSettings; while true, either call returns
        /// at once.
        /// </summary>
        public bool isUpdating;

        /// <summary>
        /// Reset together with every designer's flag by ClearIsDirtyFlags.
        /// </summary>
        public bool IsDirty { get; set; }
        #endregion

        #region List Properies
        /// <summary>
        /// Holds ordinary spaces and print packets alike; GetSpaceCount and GetPrintPacketCount
        /// tell them apart by isPrintPacket.
        /// </summary>
        public List<Design> Designs;
        public ProductManager ProductSchedule;
        #endregion

        #region Class Constructors
        /// <summary>
        /// Builds default managers so a new project is usable before OpenProject replaces them;
        /// each gets this project as its owner, and the UI controller gets no form.
        /// </summary>
        public Project()
        {
            this.UI = new AppUIController(null, this);
            this.History = new RevisionHistory(this);
            this.DefaultPrintSettings = new IXRARIX.Print.PrintSettings();
            this.Properties = new ProjectProperties(this);
            this.ProductSchedule = new ProductManager(this);
            this.Designs = new List<Design>();
            this.Connections = new Connection(this);
            this.ZoneManager = new ZoneController(this);
            this.SOOManager = new SOODataManager();
            // Defaults are loaded only when the new SOO manager starts with no data.
            if (SOOManager.IsEmpty())
            {
                SOOManager.LoadDefaults();
            }

            this.DisplayIDManager = new UniqueDisplayID(this);
        }
        #endregion

        #region Saving / Opening Projects
        /// <summary>
        /// Registers every serializer at its current version, whereas OpenProject uses the versions
        /// stored in Properties. File names are appended directly to scratchDirectory, so it must
        /// end with a path separator.
        /// </summary>
        public void SaveProject(string scratchDirectory, bool ToTemplate, string TemplatePath)
        {
            RuntimeTypeModel entityModel = TypeModel.Create();
            EntityManager.DefineEntityMetaInfo(entityModel, EntityManager.CurrentVersion);
            Connection.DefineConnectionMetaInfo(entityModel, Connection.CurrentVersion);
            ZoneController.DefineZoneManagerMetaInfo(entityModel, ZoneController.CurrentVersion);
            SOODataManager.DefineMetaInfo(entityModel, SOODataManager.CurrentProtoVersion);
            UniqueDisplayID.DefineUniqueDisplayIDMetaInfo(entityModel, UniqueDisplayID.CurrentVersion);

            //Save the Product Schedule
            this.ProductSchedule.Save(scratchDirectory);
            // Runs after the schedule is saved to the scratch directory.
            this.ProductSchedule.SavePDFLog();

            // Save project wide settings
            
            ProtobufHelper<Connection>.SerializeToFile(scratchDirectory + "connections.bin", Connections, entityModel);
            // The zone manager writes its own file and is not given entityModel here.
            string filename = scratchDirectory + "zones.bin";
            ZoneManager.SerializeToFile(filename);
            
            if (ProductToolBox != null)
                ProductToolBox.SaveToolbox();
            // FavManager must already exist; see the field comment.
            FavManager.SaveFavorites();

            // SOO data and display IDs go through the same shared type model as the connections.
            ProtobufHelper<SOODataManager>.SerializeToFile(scratchDirectory + "sooData.bin", SOOManager, entityModel);

            ProtobufHelper<UniqueDisplayID>.SerializeToFile(scratchDirectory + "displayID.bin", DisplayIDManager, entityModel);

        }


        /// <summary>
        /// Registers the entity, connection, zone and product layouts at the versions recorded in
        /// Properties.Versioning, so files written by an older format still read. SOO data and
        /// display IDs always use their current versions.
        /// </summary>
        public void OpenProject(string scratchDirectory, bool FromTemplate, string TemplatePath)
        {
            // Names the section being loaded so HandleError can report where a failure occurred.
            string stage = "Product Schedule";
            try
            {
                //Load the product Schedule
                bool useTemplate = false;

                RuntimeTypeModel entityModel = TypeModel.Create();
                IXRARIX.BaseDesigner.EntityManager.EntityManager.DefineEntityMetaInfo(entityModel, Properties.Versioning.EntityManager);
                IXRARIX.BaseDesigner.Information.Connection.DefineConnectionMetaInfo(entityModel, Properties.Versioning.ConnectionManager);
                ZoneController.DefineZoneManagerMetaInfo(entityModel, Properties.Versioning.ZoneManager);
                ProductManager.DefineProductMetaInfo(entityModel, Properties.Versioning.ProductManager);
                SOODataManager.DefineMetaInfo(entityModel, SOODataManager.CurrentProtoVersion);
                UniqueDisplayID.DefineUniqueDisplayIDMetaInfo(entityModel, UniqueDisplayID.CurrentVersion);

                // Products are read from a products subfolder, unlike the other managers, whose
                // files sit directly in scratchDirectory.
                string filename = scratchDirectory + "\\products\\products.bin";
                if (File.Exists(filename) && !useTemplate)
                {
                    this.ProductSchedule = new ProductManager(this);
                    // The freshly deserialized schedule replaces the instance made just above, and
                    // SetProject restores its link back to this project.
                    this.ProductSchedule = ProtobufHelper<ProductManager>.FileToObject(filename, entityModel);
                    this.ProductSchedule.SetProject(this);
                }
                else
                {
                    // A missing product file leaves an empty schedule for a new project.
                    if (!useTemplate)
                    {
                        //no file present new project creation.
                        this.ProductSchedule = new ProductManager(this);
                    }
                    else
                    {
                        //new template make some default products.
                        this.ProductSchedule.CreateSampleProducts();
                        this.ProductSchedule.ReadModel(this.ProductSchedule.GetProduct(1));
                    }
                }

                stage = "Connection Tree";
                string ConnectionsFile = scratchDirectory + "connections.bin";
                if (File.Exists(ConnectionsFile) && !useTemplate)
                {
                    Connections = ProtobufHelper<Connection>.FileToObject(ConnectionsFile, entityModel);
                    // A deserialized object carries no owner, so the back-reference is set by
                    // hand; the zone and display ID managers are treated the same way.
                    Connections.project = this;
                }
                else
                {
                    Connections = new Connection(this);
                }

                stage = "Zone Manager";
                string ZonesFile = scratchDirectory + "zones.bin";
                if (File.Exists(ZonesFile) && !useTemplate)
                {
                    ZoneManager = ProtobufHelper<ZoneController>.FileToObject(ZonesFile, entityModel);
                    ZoneManager.project = this;
                }
                else
                {
                    ZoneManager = new ZoneController(this);
                }


                stage = "Favorite Manager";
                // Favorites are always rebuilt and loaded through OpenFavorites, with no file
                // check here.
                FavManager = new FavoritesManager(this);
                FavManager.OpenFavorites(entityModel);


                stage = "SOO Mananger";
                string SOOFile = scratchDirectory + "sooData.bin";
                // When loaded from file, the SOO manager gets no project back-reference, and
                // defaults are loaded only when no file exists.
                if (File.Exists(SOOFile))
                {
                    SOOManager = ProtobufHelper<SOODataManager>.FileToObject(SOOFile, entityModel);
                }
                else
                {
                    SOOManager = new SOODataManager();
                    if (SOOManager.IsEmpty())
                    {
                        SOOManager.LoadDefaults();
                    }
                }

                stage = "Display ID Manager";
                string sDisplayID = scratchDirectory + "displayID.bin";
                if (File.Exists(sDisplayID) && !useTemplate)
                {
                    DisplayIDManager = ProtobufHelper<UniqueDisplayID>.FileToObject(sDisplayID, entityModel);
                    DisplayIDManager.project = this;
                }
                else
                {
                    DisplayIDManager = new UniqueDisplayID(this);
                }

            }
            catch (Exception ex)
            {
                // An exception stops all later stages, while managers already assigned in earlier
                // stages keep their new values.
                this.UI.HandleError("Unable to open project", ex, stage);
            }

        }

        private void Properties_PropertiesChanging(string propName)
        {
            // Records the project properties under the property name as an undo point on the
            // project designer.
            ProjectDesigner.UndoRedo.CommitUndoPoint(propName, Properties);
        }
        #endregion

        // Managment functions

        #region Space Management
        public Design RemoveDesign(Design space)
        {
            // Only the layout designer's products are reported to Connections, so wires tied to
            // them are dropped for that designer's ID.
            IXRARIX.BaseDesigner.BaseDesigner designer = space.GetLayoutDesigner();
            if (designer != null)
            {
                Connections.WireDeleted(designer.designManager.Entities.GetAllProducts(), designer.DesignerID);
            }
            // Designers are removed and the space taken out of Designs before its data folder is
            // deleted.
            space.RemoveAllDesigners();
            Designs.Remove(space);
            try
            {
                string errormsg = "";
                // A failure while deleting the folder is ignored, so the design stays removed from
                // the list and is still returned.
                FileIO.DeleteEntireDirectory(space.DesignDataPath, true, ref errormsg);
            }
            catch (Exception)
            {

            }
            // Returns the same object passed in, now detached from the project.
            return space;
        }
        #endregion

        public bool CanExecuteCommand(int CommandID, CommandArgs OptionalCommandArgs)
        {
            // Always allows the command, whatever the ID or args.
            return true;
        }

        public bool ExecuteCommandComplete(int CommandID, CommandArgs OptionalCommandArgs)
        {
            // Always reports completion as true.
            return true;
        }

        #region Utility Functions
        public int CreateID()
        {
            // Next's upper bound is exclusive, so IDs fall in 100000–199998. Nothing checks for
            // clashes with IDs already in use.
            return cRandom.Next(100000, 199999);
        }

        /// <summary>
        /// Refreshes the project and schedule designers, then every designer of every space. An
        /// exception inside the space loop ends the remaining refreshes, but the flag is still
        /// cleared afterwards.
        /// </summary>
        public void Update() //Hits all tabbed designers rebuilds screen.
        {
            if (isUpdating) return;	//get out if updating will result in inf. loop.
            isUpdating = true;
            ProjectDesigner.RefreshDesigner();
            this.ScheduleDesigner.RefreshDesigner();
            try
            {
                foreach (Design space in this.Designs)
                    foreach (IXRARIX.BaseDesigner.BaseDesigner designer in space.Designers)
                        designer.RefreshDesigner();
            }
            catch (Exception)
            { }
            isUpdating = false;
        }

        public void ApplyUserSettings() //Apply to all available designers... kind of a global settings change
        {
            // Same guard as Update; here no try block wraps the loop.
            if (isUpdating) return;	//get out if updating will result in inf. loop.
            isUpdating = true;
            ProjectDesigner.ApplyDesignerSettings(settings);
            ScheduleDesigner.ApplyDesignerSettings(settings);
            ProductToolBox.ApplyUserSettings(settings);
            foreach (Design space in Designs)
                foreach (IXRARIX.BaseDesigner.BaseDesigner designer in space.Designers)
                    designer.ApplyDesignerSettings(settings);
            isUpdating = false;
        }

        public void RaiseSpacePropsChanged(Design space)
        {
            // The null check covers the case of no subscribers.
            if (OnSpacePropsChanged != null)
                OnSpacePropsChanged(space);
        }

        // desigb Information Retrevial
        public IXRARIX.BaseDesigner.BaseDesigner GetDrawing(int id)
        {
            // Linear search of space designers only, so the project and schedule designers are
            // never found here. Returns the first match, or null.
            foreach(Design space in Designs){
                foreach(IXRARIX.BaseDesigner.BaseDesigner drawing in space.Designers){
                    if (drawing.DesignerID == id)
                        return drawing;
                }
            }
            return null;
        }


        /// <summary>
        /// Matches by reference, not by ID.
        /// </summary>
        public Design GetSpace(IXRARIX.BaseDesigner.BaseDesigner designer)
        {
            foreach (Design space in Designs)
                foreach (IXRARIX.BaseDesigner.BaseDesigner d in space.Designers)
                    if (designer == d)
                        return space;
            return null;
        }

        /// <summary>
        /// Returns the first design with that ID, print packets included.
        /// </summary>
        public Design GetSpace(int spaceID)
        {
            foreach (Design space in Designs)
            {
                if (space.DesignID == spaceID)
                    return space;

            }
            return null;
        }

        /// <summary>
        /// Returns a new list, so callers can change it freely. It includes ProjectDesigner but not
        /// ScheduleDesigner, and OrderBy sorts it by Title, keeping the original order for equal
        /// titles.
        /// </summary>
        public List<IXRARIX.BaseDesigner.BaseDesigner> ListOfAllDesigners()
        {
            List<IXRARIX.BaseDesigner.BaseDesigner> returnValue = new List<IXRARIX.BaseDesigner.BaseDesigner>();
            foreach (Design space in Designs)
                foreach (IXRARIX.BaseDesigner.BaseDesigner d in space.Designers)
                    returnValue.Add(d);
            returnValue.Add(ProjectDesigner);
            returnValue = returnValue.OrderBy(x => x.Title).ToList();
            return returnValue;
        }

        /// <summary>
        /// Clears only the project and space designers; the project and schedule designers' own
        /// flags are left alone.
        /// </summary>
        public void ClearIsDirtyFlags()
        {
            this.IsDirty = false;
            foreach (Design space in Designs)
                foreach (IXRARIX.BaseDesigner.BaseDesigner d in space.Designers)
                    d.IsDirty = false;
        }

        public List<IXRARIX.BaseDesigner.BaseDesigner> GetLayoutDesigners()
        {
            List<IXRARIX.BaseDesigner.BaseDesigner> returnValue = new List<IXRARIX.BaseDesigner.BaseDesigner>();
            foreach (Design s in this.Designs)
                foreach (IXRARIX.BaseDesigner.BaseDesigner b in s.Designers)
                    if (b.DesignerName == "layout")
                        returnValue.Add(b);
            return returnValue;
        }
        public List<IXRARIX.BaseDesigner.BaseDesigner> GetPrintDesigners()
        {
            List<IXRARIX.BaseDesigner.BaseDesigner> returnValue = new List<IXRARIX.BaseDesigner.BaseDesigner>();
            foreach (Design s in this.Designs)
                foreach (IXRARIX.BaseDesigner.BaseDesigner b in s.Designers)
                    if (b.DesignerName == "printpage")
                        returnValue.Add(b);
            return returnValue;
        }

        /// <summary>
        /// Counts spaces only; print packets are excluded.
        /// </summary>
        public Int32 GetSpaceCount()
        {
            Int32 returnValue = 0;
            foreach (Design s in Designs)
                if (!s.isPrintPacket) returnValue++;
            return returnValue;
        }

        /// <summary>
        /// Never returns null: with no packet present, one is created and added to Designs.
        /// </summary>
        public Design GetPrintPacket()
        {
            foreach (Design s in Designs)
                if (s.isPrintPacket) return s;
            return AddPrintPacket();

        }

        /// <summary>
        /// Names are numbered from the existing packet count. With no packets the name is "Print
        /// Pages"; with two already present, cnt becomes 3, giving "Print Pages 3". The ID comes
        /// from CreateID.
        /// </summary>
        public Design AddPrintPacket()
        {

            Int32 cnt = GetPrintPacketCount();
            cnt++;
            string sName = "Print Pages";
            if (cnt > 1)
                sName = sName + " " + cnt.ToString();
            Design returnValue = new Design(sName, "", this.CreateID(), this);
            returnValue.isPrintPacket = true;
            Designs.Add(returnValue);
            return returnValue;

        }

        /// <summary>
        /// Counts Designs flagged as print packets, the complement of GetSpaceCount.
        /// </summary>
        public Int32 GetPrintPacketCount()
        {
            Int32 returnValue = 0;
            foreach (Design s in Designs)
                if (s.isPrintPacket) returnValue++;
            return returnValue;
        }
        #endregion
    }
}
