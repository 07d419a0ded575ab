/*
 * Holds one solid for sectioning: its faces, optional face groups, display attributes, a status
 * flag, a k-DOP type and a transform, with enums for the type and status values.
 */
using System.Collections.Generic;
using System.Windows.Media.Media3D;

namespace Eng_KDop
{
    public class SolidStruct
    {
        public int id;

        public string name;

        public List<Polygon> faces;

        public List<List<Polygon>> group_faces;

        public int layer;

        public int color;

        public StatusField statusFlag;

        public KDopType kDopType;

        public Matrix3D transformToOrigin;

        public SolidStruct()
        {
            this.faces = new List<Polygon>();

            this.group_faces = new List<List<Polygon>>();
        }

        /// <summary>
        /// Copies metadata only: both face lists start empty, kDopType stays Type_Default, and the
        /// Matrix3D struct is copied by value.
        /// </summary>
        public SolidStruct(SolidStruct copy)
        {
            this.group_faces = new List<List<Polygon>>();
            this.faces = new List<Polygon>();
            this.id = copy.id;
            this.name = copy.name;
            this.layer = copy.layer;
            this.color = copy.color;
            this.statusFlag = copy.statusFlag;
            this.transformToOrigin = copy.transformToOrigin;
        }
    }

    public enum KDopType : short
    {
        Type_Default = 0,

        Type_BoundingVolume = 1,
    }

    public enum StatusField : short
    {
        Section_NoChange = 0,

        Section_Clipped,

        Section_Discarded,

        /// <summary>
        /// The explicit 16 restarts numbering, so the next two members are 17 and 18.
        /// </summary>
        KDOP_Section_NoChange = 16,

        KDOP_Section_Clipped,

        KDOP_Section_Discarded,
    }
}
