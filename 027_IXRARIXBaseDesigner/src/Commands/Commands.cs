/*
 * Defines the numeric ids for file, edit, view, project, panel and zoom controls, grouped in
 * numbered blocks inside the ControlID enum; the Commands class holds nothing else.
 */
using System;

namespace IXRARIX.BaseDesigner.Commands
{
    [Serializable()]
    public class Commands
    {

        

        public Commands()
        {

        }

        /// <summary>
        /// A member without an explicit value takes the previous value plus one. So
        /// ID_Project_CloseAll through ID_Project_AddPaperPacket run from 1643 to 1649,
        /// ID_Show_Layers is 1701, and ID_Zoom_In through ID_Zoom_Window are 1751 to 1753.
        /// </summary>
        public enum ControlID
        {
            ID_File_Icon = 100,
            ID_File_New = 101,
            ID_File_Open = 102,
            ID_File_Save = 103,
            ID_File_SaveAs = 104,
            ID_File_Import = 105,
            ID_File_Export = 106,
            ID_File_Print = 107,
            ID_File_Project = 108,

            ID_Edit_Insert = 199,
            ID_Edit_Undo = 200,
            ID_Edit_Redo = 201,
            ID_Edit_Properties = 202,
            ID_Edit_PropertiesOld = 203,
            ID_Edit_SelectObject = 204,
            ID_Edit_SelectColor = 205,

            ID_View_CommandBar = 299,
            ID_View_Zoom_All = 300,
            ID_View_Zoom_Center = 301,
            ID_View_Zoom_In = 302,
            ID_View_Zoom_Out = 303,
            ID_View_Zoom_Previous = 304,
            ID_View_Zoom_Site = 305,
            ID_View_Zoom_Window = 306,
            ID_View_PlanView = 310,
            

            ID_Project_CloseSpace = 1642,
            ID_Project_CloseAll,
            ID_Project_AddSpace,
            ID_Project_AddLayout,
            ID_Project_AddRisor,
            ID_Project_AddPaperPage,
            ID_Project_AddZone,
            ID_Project_AddPaperPacket,

            /// <summary>
            /// The explicit 1660 leaves 1650 to 1659 unassigned in this enum.
            /// </summary>
            ID_Project_ProjExpCopy = 1660,
            ID_Project_ProjExpDelete = 1661,

            ID_Show_Properties = 1700,
            ID_Show_Layers,
            ID_Show_Stats,
            ID_Show_Designer = 1710,

            ID_Zoom_Extents = 1750,
            ID_Zoom_In,
            ID_Zoom_Out,
            ID_Zoom_Window
            
        }
    }
}
