/*
 * Reads solids and their polygon groups from a binary file, replaces suitable face groups with
 * simpler k-DOP polygons, and writes the solids back out in the same layout. Main drives the path:
 * ReadBinaryFile fills a list, PerformKDOPS groups the solids by name and runs PerformKDOP on up
 * to four groups at once, TransformedCopy moves each result back by the inverse of its
 * transformToOrigin matrix, and WriteBinaryFile serialises them. For each face group, PerformKDOP
 * may rotate the group to shrink its bounding volume, builds a BoundingVolumeHierarchy and picks
 * the shallowest split depth whose k-DOPs pass a volume and area test. The k-DOP polygons are kept
 * only when they give fewer polygons than the original group. Solids with the same name share a
 * dictionary keyed by a hash of their shape, so a later matching solid can reuse cached faces
 * instead of being recomputed.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Media.Media3D;
using System.IO;
using System.Windows;
using System.Threading.Tasks;

namespace Eng_KDop
{
    /// <summary>
    /// Holds the whole pipeline as static methods; the only state shared between calls is what is
    /// passed in, namely the output bag and the per-group cache dictionary.
    /// </summary>
    class Program
    {
        public static void Main(string[] args)
        {
            // With no arguments there is no input path, so nothing is read or written.
            if (args.Length == 0) return;

            string inputFilePath = args[0];
            string inputFolder = Path.GetDirectoryName(inputFilePath);
            string outputFileName = "KDopOutput.bin";
            // The output always goes next to the input file under a fixed name, replacing any
            // earlier output there.
            string outputFilePath = Path.Combine(inputFolder, outputFileName);
       
        
            List<SolidStruct> solidLists = new List<SolidStruct>();
            List<PlaneOld> sectionLists = new List<PlaneOld>();
        
            if (File.Exists(inputFilePath))
            {
                // Section planes in the file are read only to step past them; sectionLists is
                // handed in but this reader adds nothing to it.
                ReadBinaryFile(inputFilePath, solidLists, sectionLists);

                // Perform k-dop algorithm
                IEnumerable<SolidStruct> kDopOutput = TransformedCopy(PerformKDOPS(solidLists));

                // A missing input file skips all work, so no output file is created in that case.
                WriteBinaryFile(outputFilePath, kDopOutput);
            }
        }

        /// <summary>
        /// Builds new solids whose faces are mapped back out of origin space; PerformKDOP moved the
        /// faces in place by transformToOrigin, and this applies the inverse.
        /// </summary>
        private static IEnumerable<SolidStruct> TransformedCopy(ConcurrentBag<SolidStruct> kDopOutput)
        {
            List<SolidStruct> solidStructs = new List<SolidStruct>();
            foreach(var solid in kDopOutput)
            {
                // Matrix3D is a struct, so this gives a local value; inverting it leaves the
                // solid's own transformToOrigin unchanged.
                var rotateOriginalTransform = solid.transformToOrigin * Matrix3D.Identity;
                // Invert throws for a matrix that has no inverse; no handler here, so such an
                // exception would leave Main without writing output.
                rotateOriginalTransform.Invert();
                // TransformSolidNoRef builds new polygons, so the faces in the bag, which may be
                // shared through the cache, are only read here.
                solidStructs.Add(TransformSolidNoRef(rotateOriginalTransform, solid));
            }

            return solidStructs;
        }

        /// <summary>
        /// Processes solids grouped by name; each group runs sequentially on one worker, and at
        /// most four groups run at the same time.
        /// </summary>
        public static ConcurrentBag<SolidStruct> PerformKDOPS(IEnumerable<SolidStruct> solidInput)
        {
            // ConcurrentBag gives no ordering guarantee, so the written solids may come out in a
            // different order from the input.
            ConcurrentBag<SolidStruct> kDopOutput = new ConcurrentBag<SolidStruct>();
            // Grouping by name means the identical-shape cache only ever matches solids that share
            // a name.
            var groups = solidInput.GroupBy(s => s.name);

            var options = new ParallelOptions { MaxDegreeOfParallelism = 4 };
            Parallel.ForEach(groups, options, group =>
            {
                // Parallelization at the group level
                PerformKDOPGroup(group, kDopOutput);
            });

            return kDopOutput;
        }

        /// <summary>
        /// Gives each name group its own cache, so one solid's entry can be reused by later solids
        /// of the same group; the sequential loop makes "later" follow the group's enumeration
        /// order.
        /// </summary>
        private static void PerformKDOPGroup(IGrouping<string, SolidStruct> group, ConcurrentBag<SolidStruct> kDopOutput)
        {
            ConcurrentDictionary<int, SolidStruct> identicalDictionary = new ConcurrentDictionary<int, SolidStruct>();

            foreach(var solid in group)
                PerformKDOP(solid, kDopOutput, identicalDictionary);
        }

        /// <summary>
        /// Runs solids in parallel with one shared cache; with parallel workers, which solid fills
        /// a cache entry first depends on scheduling.
        /// </summary>
        private static void PerformKDOPList(IEnumerable<SolidStruct> group, ConcurrentBag<SolidStruct> kDopOutput)
        {
            ConcurrentDictionary<int, SolidStruct> identicalDictionary = new ConcurrentDictionary<int, SolidStruct>();
            var options = new ParallelOptions { MaxDegreeOfParallelism = 4 };
            Parallel.ForEach(group, options, solid =>
            {
                PerformKDOP(solid, kDopOutput, identicalDictionary);
            });
        }
        
        /// <summary>
        /// Simplifies one solid and adds exactly one solid to kDopOutput: the input unchanged for a
        /// discarded section or on any exception, a copy with cached faces on a cache hit, or a
        /// copy with recomputed faces otherwise. A new entry goes into the dictionary only on the
        /// recompute path.
        /// </summary>
        private static void PerformKDOP(SolidStruct solid, ConcurrentBag<SolidStruct> kDopOutput, ConcurrentDictionary<int, SolidStruct> dictionary)
        {
            try
            {
                // Depth used for the hierarchy split, for the reference k-DOP set and as the last
                // level tried when choosing a level.
                int splitLevel = 6; //6
                // Groups with fewer faces than this are kept unchanged; the value is also passed
                // to cube.KDOP.
                int minLevel = 10;
                if (solid.statusFlag == StatusField.Section_Discarded)
                {
                    short addStatus_SECTION_DISCARDED = 0x0000;
                    // Adding zero leaves the flag as it was; the solid is emitted with its faces
                    // neither regrouped nor moved to origin space.
                    solid.statusFlag = (StatusField)(addStatus_SECTION_DISCARDED + (short)solid.statusFlag);
                    kDopOutput.Add(solid);
                    return;
                }
                // For bounding-volume solids the face groups are rebuilt first so that glass ends
                // up in a single group.
                if(solid.kDopType == KDopType.Type_BoundingVolume)
                {
                    List<List<Polygon>> others;
                    List<Polygon> glass;
                    // Partial transmittance (strictly between 0 and 1) marks glass. Example:
                    // groups A (all 0), B (one face at 0.5), C (one face at 1) give others = [A]
                    // and glass = every face of B and C in one list.
                    if(solid.group_faces.Where(group => group.Exists(p => p.transmittance > 0 && p.transmittance < 1)).Count() > 0)
                    {
                        // has glass transmittace
                        others = solid.group_faces.Where(group => !group.Exists(p => p.transmittance > 0)).ToList();
                        // Groups with any transmittance above zero, including fully transmitting
                        // faces, are flattened together into the one glass list.
                        glass = solid.group_faces.Where(group => group.Exists(p => p.transmittance > 0)).SelectMany(f => f).ToList();
                    }
                    else
                    {
                        // no glass, merge all faces into one group
                        others = new List<List<Polygon>>();
                        // Without partial transmittance every face is merged into a single list;
                        // the variable name is reused, but here it holds all faces.
                        glass = solid.group_faces.SelectMany(g => g).ToList();
                    }
                    // The rebuilt order puts the untouched groups first and the merged group last;
                    // an empty merged list is not added.
                    solid.group_faces = new List<List<Polygon>>();
                    if (others.Count() > 0) solid.group_faces.AddRange( others);
                    if (glass.Count() > 0) solid.group_faces.Add(glass);

                }
                // Faces are moved in place into origin space. TransformedCopy later applies the
                // inverse of this matrix, so the output ends up back in world space.
                TransformSolid(solid.transformToOrigin, solid);

                #region Create Key
                // A k-DOP over all faces of the solid, used here only for its center in the key.
                var wholeSolidKDop = new KDop(solid.group_faces.SelectMany(g => g).ToList(), splitLevel);
                XYZ center = (wholeSolidKDop.GetCenter());
                // The key is built as a double sum of shape and appearance values and then hashed;
                // two solids whose sums are equal are treated as identical.
                double key = 0;

                // Group structure
                key += solid.group_faces.Count();

                // The name hash is the same for every solid in one call of PerformKDOPGroup, since
                // they are grouped by name.
                key += solid.name.GetHashCode();

                // Colors are the distinct values of the group; their sum does not depend on the
                // frequency ordering used to list them.
                foreach (var group in solid.group_faces)
                {
                    // Group Color
                    foreach (int color in new List<int>(group.Select(s => s.color)
                            .GroupBy(s => s, s => s)
                            .OrderByDescending(s => s.Count()).Select(s => s.Key)))
                        key += color;

                    // Per-group k-DOP whose Distances feed the key; rounding to two decimals lets
                    // tiny coordinate differences map to the same key.
                    var startTemp = new KDop(group, splitLevel);

                    // The whole-solid center is added once per group, and each group adds its face
                    // count and its own box bounds (each weighted by its index), so groups of
                    // different shapes give different keys.
                    key += (
                            Math.Round(center.X, 2) + Math.Round(center.Y, 2) + Math.Round(center.Z, 2)
                           );
                    // Weighting each distance by its index makes swapped distances change the sum.
                    // Example: distances 1.0 and 2.0 give 1*1 + 2*2 = 5, while 2.0 and 1.0 give 4.
                    key += group.Count() + startTemp.Distances.Select((d, i) => Math.Round(d, 2) * (i + 1)).Sum();
                }
                #endregion

                // Different doubles can share an int hash, so a hit means equal hash, not a proven
                // equal shape.
                int keyID = key.GetHashCode();
                SolidStruct cachedSolid;

                // Reuse is limited to solids with a non-identity transform, more than one face
                // group and no Section_Clipped flag. The cached faces are in origin space, and
                // each solid's own inverse transform later places the shared shape at that solid's
                // position.
                if (solid.transformToOrigin.IsIdentity == false && solid.group_faces.Count > 1
                    && solid.statusFlag != StatusField.Section_Clipped && dictionary.TryGetValue(keyID, out cachedSolid)) //table has this key
                {
                    var newSolid = new SolidStruct(solid);
                    newSolid.id = solid.id;
                    // Keeps this solid's own flags and takes only the 0x0100 clipped bit from the
                    // cached solid, so the copy reports clipping exactly when the cached result
                    // did.
                    newSolid.statusFlag = (StatusField)((short)solid.statusFlag | ((short)cachedSolid.statusFlag & 0x0100));


                    newSolid.transformToOrigin = solid.transformToOrigin;
                    // The face lists are shared by reference with the cached solid rather than
                    // copied.
                    newSolid.group_faces = cachedSolid.group_faces;

                    //copy entry
                    kDopOutput.Add(newSolid);
                }
                else
                {
                    SolidStruct newSolid = new SolidStruct(solid);
                    // Collects every chosen k-DOP across all groups of the solid; a polygon's
                    // kdopId is its index in this list, which the containment step relies on.
                    List<KDop> allKDopResult = new List<KDop>();

                    // Do KDOP for every group polygon.
                    foreach (var faceGroup in solid.group_faces)
                    {
                        List<List<Polygon>> kDopResultPolys = new List<List<Polygon>>();

                        // Small groups are passed through as they are and take no part in the
                        // k-DOP work.
                        if (faceGroup.Count() < minLevel)
                        {
                            newSolid.group_faces.Add(faceGroup);
                            continue;
                        }
                        //Perform Transformation, reference: https://math.stackexchange.com/questions/1168239/computing-the-rotation-that-a-homogeneous-matrix-represents-in-3d
                        var polygonList = faceGroup;
                        // Distinct colors ordered by how often they occur, so index 0 is the most
                        // common color; it later colours every k-DOP polygon of this group.
                        var ogColorList = new List<int>(polygonList.Select(s => s.color)
                            .GroupBy(s => s, s => s)
                            .OrderByDescending(s => s.Count()).Select(s => s.Key));

                        var ogReflectanceList = new List<float>(polygonList
                            .Select(s => s.reflectance)
                            .GroupBy(s => s, s => s)
                            .OrderByDescending(s => s.Count()).Select(s => s.Key));

                        var ogTransmittanceList = new List<float>(polygonList
                            .Select(s => s.transmittance)
                            .GroupBy(s => s, s => s)
                            .OrderByDescending(s => s.Count()).Select(s => s.Key));

                        // A bounding-volume group with any transmitting face skips the quality
                        // test and takes the k-DOPs of level 0.
                        bool glassTrans = ogTransmittanceList.Exists(p => p > 0) && solid.kDopType == KDopType.Type_BoundingVolume;

                        int ogPolyCount = polygonList.Count();

                        // NaN areas are dropped, so totalArea and the tessellation ratio count
                        // only polygons with a numeric area.
                        var polyAreaList = polygonList.Select(p => p.Area())
                                                .Where(a => !double.IsNaN(a))
                                                .ToList();
                        var totalArea = polyAreaList.Sum();

                        Matrix3D rotationalTransform = new Matrix3D();
                        // All three axes are evaluated, but at most one rotation is applied: Z is
                        // preferred, and Y or X are used only when the group's total area exceeds
                        // 2.
                        MyTransformResult transformResultZ = findPossibleRotationalTransformedDegree(polygonList, new Vector3D(0, 0, 1));
                        MyTransformResult transformResultY = findPossibleRotationalTransformedDegree(polygonList, new Vector3D(0, 1, 0));
                        MyTransformResult transformResultX = findPossibleRotationalTransformedDegree(polygonList, new Vector3D(1, 0, 0));
                        
                        if(!transformResultZ.transform.IsIdentity)
                        {
                            rotationalTransform.Append(transformResultZ.transform);
                            // The rotated list holds new polygons; the returned transform is
                            // inverted later to bring the k-DOP output back.
                            polygonList = transformResultZ.transformPolygon;
                        }
                        else if(!transformResultY.transform.IsIdentity && totalArea > 2)
                        {
                            rotationalTransform.Append(transformResultY.transform);
                            polygonList = transformResultY.transformPolygon;
                        }
                        else if(!transformResultX.transform.IsIdentity && totalArea > 2)
                        {
                            rotationalTransform.Append(transformResultX.transform);
                            polygonList = transformResultX.transformPolygon;
                        }

                        for (int i = 0; i < polygonList.Count(); i++)
                        {
                            // Normals are recomputed because the rotation changed vertex
                            // positions; with no rotation this writes to the group's own polygons.
                            polygonList[i].normal = polygonList[i].findNormal();
                        }
                        // A group counts as finely tessellated when more than half its polygon
                        // areas are below 0.5. Example: 7 of 12 below gives 0.58, true; with no
                        // areas the ratio is 0/0 = NaN and the test is false.
                        bool finelyTessellated = ((double)polyAreaList.Count(a => a < 0.5) / (double)polyAreaList.Count()) > 0.5;
                        bool boundingVolume = solid.kDopType == KDopType.Type_BoundingVolume;

                        // Groups that are neither finely tessellated nor bounding volumes are kept
                        // unchanged.
                        if (!(finelyTessellated || boundingVolume))
                        {
                            newSolid.group_faces.Add(faceGroup);
                            continue;
                        }

                        List<Polygon> holes = new List<Polygon>();
                        List<Polygon> glassPane = new List<Polygon>();
                        // Holes and panes are separated only when the group has more than one
                        // distinct transmittance, so a group made entirely of glass stays
                        // together.
                        if(ogTransmittanceList.Count > 1)
                        {
                            // Fully transmitting faces (transmittance 1) become holes and
                            // partially transmitting faces become panes; both leave polygonList
                            // before the hierarchy is built.
                            IsolateHoles(ref polygonList, ref holes);
                            IsolateGlassPane(ref polygonList, ref glassPane);
                        }
                        BoundingVolumeHierarchy cube = new BoundingVolumeHierarchy(polygonList);
                        cube.GetSplitPoints();
                        cube.RecursiveSplit(cube.binaryTreePoly.Root, 0, splitLevel);

                        List<KDop> maxLevelKDopResult = new List<KDop>();
                        // Reference k-DOP set at the deepest level; each shallower level is
                        // compared against it.
                        cube.KDOP(cube.binaryTreePoly.Root, 0, splitLevel, ref maxLevelKDopResult, minLevel, true);

                        // Levels are tried from 0 upward and the first acceptable one wins, so
                        // coarser results are preferred. If no level passes, kDopResultPolys stays
                        // empty and the original group is kept.
                        for (int i = 0; i <= splitLevel; i++)
                        {
                            List<KDop> currentLevelKDopResult = new List<KDop>();
                            cube.KDOP(cube.binaryTreePoly.Root, 0, i, ref currentLevelKDopResult, minLevel, true);

                            // When glassTrans is set, this is true at level 0, so glass groups
                            // always take the level-0 k-DOPs.
                            if (CurrentLevelKDopIsGoodEnough(currentLevelKDopResult, maxLevelKDopResult, i, polyAreaList)
                                || glassTrans)
                            {
                                foreach (var kdopPoly in currentLevelKDopResult)
                                {
                                    // Create new polygon before merging
                                    var dopPoly = kdopPoly.GetKDopAsPolygons();
                                    dopPoly = dopPoly.Select(p =>
                                    {
                                        // Tags every polygon of this k-DOP with the index it is
                                        // about to receive in allKDopResult, across all groups of
                                        // the solid.
                                        p.kdopId = allKDopResult.Count();
                                        return p;
                                    }).ToList();
                                    kDopResultPolys.Add(dopPoly);
                                    allKDopResult.Add(kdopPoly);
                                }
                                // Stops at the accepted level; the deeper levels are not
                                // evaluated.
                                break;
                            }
                        }

                        if (kDopResultPolys.Count() > 0)
                        {
                            List<List<Polygon>> clippedPolygonListResult = new List<List<Polygon>>();
                            List<Polygon> glassPaneResult = new List<Polygon>();
                            List<Polygon> isolatedHoleList = new List<Polygon>();
                            foreach (var eachResult in kDopResultPolys)
                            {
                                foreach (Polygon polygon in eachResult)
                                {
                                    // Walks holes backward so RemoveAt does not shift the indices
                                    // still to be visited; each hole is moved at most once.
                                    for (int i = holes.Count() - 1; i >= 0; i--)
                                    {
                                        var hole = holes[i];
                                        // A hole is kept only when the absolute plane offset of
                                        // some k-DOP polygon equals its own exactly; the tolerance
                                        // is zero.
                                        if (Math.Abs(Math.Abs(polygon.GetD()) - Math.Abs(hole.GetD())) <= 0)
                                        {
                                            isolatedHoleList.Add(hole);
                                            holes.RemoveAt(i);
                                        }
                                    }
                                }
                            }
                            // Need to convert existing "external" glass plane into glass pane
                            foreach (Polygon polygon in glassPane)
                            {
                                // Each original pane is kept as its own one-polygon group.
                                clippedPolygonListResult.Add(new List<Polygon> { polygon });
                                // The flattened k-DOP polygon list is the same for every pane.
                                var connectList = kDopResultPolys.SelectMany(g => g).ToList();

                                XYZ normal = polygon.findNormal();
                                // Rays are cast from the pane center both ways along its normal to
                                // find the k-DOP faces the pane would project onto.
                                Ray ray = new Ray(polygon.CenterXYZ(), normal);
                                Ray ray2 = new Ray(polygon.CenterXYZ(), -normal);

                                foreach (var connectPolygon in connectList)
                                {
                                    double dist, dist2;
                                    if (ray.planeIntersection(connectPolygon.vertexArray, out dist))
                                    {
                                        // For each k-DOP plane the ray hits, a copy of the pane is
                                        // shifted by normal times the reported distance and marked
                                        // fully transmitting, giving an opening on the k-DOP
                                        // surface.
                                        Polygon moveCopy = new Polygon(polygon);
                                        moveCopy.transmittance = 1;
                                        for (int i = 0; i < moveCopy.vertexArray.Count(); i++)
                                        {
                                            moveCopy.vertexArray[i] += normal * dist;
                                        }
                                        glassPaneResult.Add(moveCopy);
                                    }
                                    if (ray2.planeIntersection(connectPolygon.vertexArray, out dist2))
                                    {
                                        Polygon moveCopy2 = new Polygon(polygon);
                                        moveCopy2.transmittance = 1;
                                        for (int i = 0; i < moveCopy2.vertexArray.Count(); i++)
                                        {
                                            moveCopy2.vertexArray[i] += -normal * dist2;
                                        }
                                        glassPaneResult.Add(moveCopy2);
                                    }
                                }
                            }

                            if (glassPaneResult.Count() > 0)
                            {
                                clippedPolygonListResult.Add(glassPaneResult);
                            }

                            if (isolatedHoleList.Count() > 0)
                            {
                                // Projected panes are bucketed by plane offset rounded to four
                                // decimals so a hole can be matched to a pane on the same plane.
                                var glassPaneGroups = new List<IGrouping<double, Polygon>>(glassPaneResult.GroupBy(p => Math.Round(p.GetD(), 4)));

                                foreach (var holeGroup in new List<IGrouping<double, Polygon>>(isolatedHoleList.GroupBy(p => Math.Round(p.GetD(), 4))))
                                {
                                    double ogD = holeGroup.Key;
                                    // A hole group is re-added only when no projected pane lies on
                                    // its rounded plane and the group is not glass.
                                    if (!glassPaneGroups.Exists(createdGroup => createdGroup.Key == ogD)
                                        && !glassTrans)
                                    {
                                        List<Polygon> addGroup = holeGroup.ToList();
                                        clippedPolygonListResult.Add(addGroup);
                                    }
                                }
                            }
                            // Inverting the applied rotation undoes it; with no rotation applied
                            // the matrix stays the identity.
                            rotationalTransform.Invert();
                            for (int i = 0; i < kDopResultPolys.Count(); i++)
                            {
                                TransformSolid(rotationalTransform, kDopResultPolys[i]);

                                for (int j = 0; j < kDopResultPolys[i].Count; j++)
                                {
                                    kDopResultPolys[i][j].id = 0;
                             
                                    // Every k-DOP polygon takes the group's most common color,
                                    // transmittance and reflectance; their ids are reset to 0.
                                    kDopResultPolys[i][j].color = ogColorList[0];
                                    kDopResultPolys[i][j].transmittance = ogTransmittanceList[0];
                                    kDopResultPolys[i][j].reflectance = ogReflectanceList[0];

                                    // Normals are rebuilt from the back-rotated vertices.
                                    kDopResultPolys[i][j].normal = XYZ.FindNormalFromVertices(kDopResultPolys[i][j].vertexArray);
                                }
                            }

                            for (int i = 0; i < clippedPolygonListResult.Count(); i++)
                            {
                                // Panes and holes were split off after the rotation, so they must
                                // be rotated back too, but they keep their own attributes.
                                TransformSolid(rotationalTransform, clippedPolygonListResult[i]);
                            }

                            // extend list
                            kDopResultPolys.AddRange(clippedPolygonListResult);

                            // discard the result if it has no fewer polygons than the original
                            if ( ogPolyCount <= kDopResultPolys.SelectMany(s => s).Count())
                                kDopResultPolys.Clear();
                        }
                        // An empty result (no accepted level, or output not smaller than the
                        // input) keeps the original group's list.
                        if (kDopResultPolys.Count() == 0 && faceGroup.Count() > 0)
                        {
                            kDopResultPolys = new List<List<Polygon>>();
                            kDopResultPolys.Add(faceGroup);
                        }

                        newSolid.group_faces.AddRange(kDopResultPolys);
                    }

                    #region Eliminate those contained KDOP
                    {
                        // Finds k-DOPs that IsCompletelyInsideOf reports as inside the others and
                        // removes every face group holding a polygon tagged with that index.
                        List<int> indexList = new List<int>();
                        for (int i = 0; i < allKDopResult.Count(); i++)
                        {
                            if (allKDopResult[i].IsCompletelyInsideOf(allKDopResult))
                                indexList.Add(i);
                        }

                        foreach (var index in indexList)
                        {
                            newSolid.group_faces.RemoveAll(kdopPoly => kdopPoly.Exists(kp => kp.kdopId == index));
                        }
                        // Copy the rest 
                        if (newSolid.group_faces.SelectMany(f => f).Count() == solid.group_faces.SelectMany(f => f).Count())
                        {
                            // NO CHANGE detectected
                            short addStatus_SECTION_NO_CHANGE = 0x0000;
                            // Adding zero keeps the input flag.
                            newSolid.statusFlag = (StatusField)(addStatus_SECTION_NO_CHANGE + (short)solid.statusFlag);
                        }
                        else
                        {
                            short addStatus_SECTION_CLIPPED = 0x0100;
                            // Sets the 0x0100 clipped bit while keeping the others; a cache hit
                            // later copies this bit.
                            newSolid.statusFlag = (StatusField)(addStatus_SECTION_CLIPPED | (short)solid.statusFlag);
                        }
                        
                        // TryAdd keeps the first entry for a key, so later solids with the same
                        // key neither replace nor refresh it.
                        dictionary.TryAdd(keyID, newSolid);
                        kDopOutput.Add(newSolid);

                        #endregion Eliminate those contained KDOP
                    }
                }
            }
        
            catch
            {
                short addStatus_SECTION_DISCARDED = 0x0000;
                // On any exception the input solid is emitted with its flag unchanged; its faces
                // may already be regrouped and moved to origin space, depending on where the
                // failure occurred.
                solid.statusFlag = (StatusField)(addStatus_SECTION_DISCARDED + (short)solid.statusFlag);
                kDopOutput.Add(solid);
            }
            
        }

        /// <summary>
        /// Overwrites each vertex of the given polygons in place, so every holder of these polygon
        /// objects sees the new positions.
        /// </summary>
        public static void TransformSolid(Matrix3D rotationalTransform, List<Polygon> polyList)
        {
            for (int i = 0; i < polyList.Count(); i++)
            {
                for (int j = 0; j < polyList[i].vertexArray.Count(); j++)
                {
                    polyList[i].vertexArray[j] = new XYZ(rotationalTransform.Transform(new Point3D(polyList[i].vertexArray[j].Point.X, polyList[i].vertexArray[j].Point.Y, polyList[i].vertexArray[j].Point.Z)));
                }
            }
        }

        /// <summary>
        /// In-place version for every group of a solid; PerformKDOP uses it to move faces into
        /// origin space.
        /// </summary>
        public static void TransformSolid(Matrix3D rotationalTransform, SolidStruct solid)
        {
            for (int i = 0; i < solid.group_faces.Count(); i++)
            {
                for (int j = 0; j < solid.group_faces[i].Count(); j++)
                {
                    for (int k = 0; k < solid.group_faces[i][j].vertexArray.Count(); k++)
                    {
                        // Each vertex goes through a Point3D because Matrix3D.Transform works on
                        // WPF point types.
                        var originPoint = new Point3D(solid.group_faces[i][j].vertexArray[k].Point.X, solid.group_faces[i][j].vertexArray[k].Point.Y, solid.group_faces[i][j].vertexArray[k].Point.Z);
                        var transformedPoint = rotationalTransform.Transform(originPoint);
                        solid.group_faces[i][j].vertexArray[k] = new XYZ(transformedPoint);
                    }
                }
            }
        }

        /// <summary>
        /// Copies the solid and appends a transformed copy of each face group, leaving the source
        /// polygons untouched.
        /// </summary>
        public static SolidStruct TransformSolidNoRef(Matrix3D rotationalTransform, SolidStruct solid)
        {
            SolidStruct transformedSolid = new SolidStruct(solid);
            foreach (var faceGroup in solid.group_faces)
            {
                transformedSolid.group_faces.Add(TransformSolidNoRef(rotationalTransform, faceGroup));
            }

            return transformedSolid;
        }

        /// <summary>
        /// Builds one new polygon per input polygon from a fresh vertex array, so the source
        /// polygons keep their positions.
        /// </summary>
        public static List<Polygon> TransformSolidNoRef(Matrix3D rotationalTransform, List<Polygon> polyList)
        {
            List<Polygon> transformedPolygons = new List<Polygon>();
            foreach (var p in polyList)
            {
                XYZ[] vertices = new XYZ[p.vertexArray.Length];
                for (int i = 0; i < p.vertexArray.Length; i++)
                {
                    var oriVer = p.vertexArray[i];
                    vertices[i] = new XYZ(rotationalTransform.Transform(new Point3D(oriVer.Point.X, oriVer.Point.Y, oriVer.Point.Z)));
                }
                transformedPolygons.Add(new Polygon(p, vertices));
            }

            return transformedPolygons;
        }

        /// <summary>
        /// Reads a little-endian binary file: a section count with four floats per section, then a
        /// solid count. Each solid holds two shorts, an id, a name, layer, color, 16 matrix floats,
        /// and nested groups of polygons with their vertices. A short file makes the reader throw,
        /// and nothing here catches it.
        /// </summary>
        private static void ReadBinaryFile(string inputFilePath, List<SolidStruct> solidLists, List<PlaneOld> sectionLists)
        {
            using (FileStream fs = new FileStream(inputFilePath, FileMode.Open))
            {
                using (BinaryReader reader = new BinaryReader(fs))
                {
                    // Read section
                    int sectionCount = reader.ReadInt32();
                    // Section values are read only to advance the stream to the solids.
                    for (int i = 0; i < sectionCount; i++)
                    {
                        var p1 = reader.ReadSingle();
                        var p2 = reader.ReadSingle();
                        var p3 = reader.ReadSingle();
                        var p4 = reader.ReadSingle();
                    }

                    // Read solids
                    int solidCount = reader.ReadInt32();
                    for (int i = 0; i < solidCount; i++)
                    {
                        SolidStruct s = new SolidStruct();
                        
                        s.statusFlag = (StatusField)reader.ReadInt16();

                        s.kDopType = (KDopType)reader.ReadInt16();

                        s.id = reader.ReadInt32();
                        s.name = reader.ReadRLEString();
                        s.layer = reader.ReadInt32();
                        s.color = reader.ReadInt32();

                        float[] values = new float[16];
                        // Loop through and read 16 single precision floating point values
                        for (int v = 0; v < 16; v++)
                        {
                            values[v] = reader.ReadSingle();
                        }
                        // An all-zero matrix means no transform and is read as the identity;
                        // WriteBinaryFile uses this when it writes 16 zeros.
                        if (values.All(v => v == 0))
                        {
                            s.transformToOrigin = Matrix3D.Identity;
                        } else
                        {
                            // Matrix3D takes values row by row, so values 12 to 14 are the
                            // translation offsets.
                            s.transformToOrigin = new Matrix3D(
                                values[0], values[1], values[2], values[3],
                                values[4], values[5], values[6], values[7],
                                values[8], values[9], values[10], values[11],
                                values[12], values[13], values[14], values[15]
                            );
                        }
                       
                        int groupCount = reader.ReadInt32();
                        s.group_faces = new List<List<Polygon>>();

                        for (int j = 0; j < groupCount; j++)
                        {
                            int faceCount = reader.ReadInt32();
                            List<Polygon> eachGroup = new List<Polygon>();

                            // Polygon data
                            for (int k = 0; k < faceCount; k++)
                            {
                                Polygon polygon = new Polygon();
                                polygon.id = reader.ReadInt32();
                                polygon.transmittance = reader.ReadSingle();
                                polygon.color = reader.ReadInt32();
                                polygon.reflectance = reader.ReadSingle();
                                int vertexArrayCount = reader.ReadInt32();

                                polygon.vertexArray = new XYZ[vertexArrayCount];
                                for (int l = 0; l < vertexArrayCount; l++)
                                {
                                    float x = reader.ReadSingle();
                                    float y = reader.ReadSingle();
                                    float z = reader.ReadSingle();
                                    polygon.vertexArray[l] = new XYZ(x, y, z);
                                }

                                // Normals are not stored in the file and are rebuilt from the
                                // vertices on load.
                                polygon.normal = polygon.findNormal();
                                
                                eachGroup.Add(polygon);
                            }
                            s.group_faces.Add(eachGroup);
                        }
                        solidLists.Add(s);
                    }

                    }
                }
            }

        /// <summary>
        /// Writes the same layout that ReadBinaryFile reads, so the output can be read back by it.
        /// </summary>
        private static void WriteBinaryFile(string outputFilePath, IEnumerable<SolidStruct> kDopOutput)
        {
            using (FileStream fs = new FileStream(outputFilePath, FileMode.Create))
            {
                using (BinaryWriter writer = new BinaryWriter(fs))
                {
                    // A section count of zero, so the section block is empty.
                    writer.Write(0); // ReadInt32

                    //Write each solid
                    writer.Write(kDopOutput.Count());
                    foreach (var solid in kDopOutput)
                    {
                        writer.WriteShort((short)solid.statusFlag);

                        writer.WriteShort((short)solid.kDopType);
                        writer.WriteInteger(solid.id);
                        writer.WriteRLEString(solid.name);

                        writer.WriteInteger(solid.layer);
                        writer.WriteInteger(solid.color);

                        // Faces have been transformed back to world space, so the matrix is
                        // written as all zeros, which the reader turns into the identity.
                        for (int i = 0; i < 16; i++)
                            writer.WriteFloat(0);

                        //Write group of polygon, saved as kdop result
                        writer.WriteInteger(solid.group_faces.Count());
                        foreach (var eachGroupPoly in solid.group_faces)
                        {
                            // polygon of each group
                            writer.Write(eachGroupPoly.Count());
                            foreach (var poly in eachGroupPoly)
                            {
                                // write one polygon
                                writer.WriteInteger(poly.id);
                                writer.WriteFloat(poly.transmittance);
                                writer.WriteInteger(poly.color);
                                writer.WriteFloat(poly.reflectance);

                                // Normals are not written; the reader recomputes them.
                                writer.WriteInteger(poly.vertexArray.Count());

                                for (int j = 0; j < poly.vertexArray.Count(); j++)
                                {
                                    writer.WriteXYZ(poly.vertexArray[j]);
                                }
                            }
                        }
                    }
                }
            }
        }


        /// <summary>
        /// Moves every face with transmittance exactly 1 from faces into holes. Indices are
        /// collected first and handled in descending order, so each RemoveAt leaves the remaining
        /// indices valid.
        /// </summary>
        private static void IsolateHoles(ref List<Polygon> faces, ref List<Polygon> holes)
        {
            // A ref parameter cannot be captured by a lambda in C#, so the list is copied into a
            // local for the Where clause.
            var faceLocal = faces;
            foreach (var index in Enumerable.Range(0, faceLocal.Count).Where(i => faceLocal[i].transmittance == 1).ToList().OrderByDescending(i => i).ToList())
            {
                holes.Add(faces[index]);
                faces.RemoveAt(index);
            }
        }

        /// <summary>
        /// Same pattern as IsolateHoles, for faces whose transmittance is strictly between 0 and 1.
        /// </summary>
        private static void IsolateGlassPane(ref List<Polygon> faces, ref List<Polygon> glassPane)
        {
            var faceLocal = faces;
            foreach (var index in Enumerable.Range(0, faceLocal.Count).Where(i => faceLocal[i].transmittance < 1 && faceLocal[i].transmittance > 0).ToList().OrderByDescending(i => i).ToList())
            {
                glassPane.Add(faces[index]);
                faces.RemoveAt(index);
            }
        }

        // Perform possible rotational transformation with case "Wall at angle"
        private static MyTransformResult findPossibleRotationalTransformedDegree(List<Polygon> polygonList, Vector3D axis)
        {
            //find the axis need to to rotate
            MyTransformResult result = new MyTransformResult { transform = Matrix3D.Identity, transformPolygon = polygonList, volume = 0 };

            // Groups of more than 1000 polygons are not rotated, which skips the 37 k-DOP builds
            // below.
            if (polygonList.Count() > 1000) return result;


            List<MyTransformResult> mTRs = new List<MyTransformResult>();
            FixedSizedQueue<MyTransformResult> tempQ = new FixedSizedQueue<MyTransformResult>();
            tempQ.Limit = 5;

            // Starting at double.MaxValue lets the first numeric volume replace the identity
            // result; a NaN volume never compares smaller.
            double smallestVolume = double.MaxValue;
            // Tries 37 angles about the axis, from -45 to 45 degrees in 2.5-degree steps; the WPF
            // Quaternion constructor takes the angle in degrees.
            for (double degreeToFind = -45; degreeToFind <= 45; degreeToFind += 2.5)
            {
                Matrix3D tempMatrix = new Matrix3D();
                tempMatrix.Rotate(new Quaternion(axis, degreeToFind));

                List<Polygon> transformedPolyList = TransformSolidNoRef(tempMatrix, polygonList);
                // Find the volume
                var tempKDop = new KDop(transformedPolyList, 6);
                double volume = tempKDop.GetVolume();

                // A strict comparison keeps the earlier angle when volumes tie. The returned
                // transform is the identity only when 0 degrees wins or when no volume comparison
                // succeeds.
                if (volume < smallestVolume)
                {
                    smallestVolume = volume;
                    result = new MyTransformResult { volume = smallestVolume, transform = tempMatrix, transformPolygon = transformedPolyList };
                }
            }

            return result;
        }

        /// <summary>
        ///  Step 2 - KDOP, Filter for acceptable KDOP, this part decides the accuracy of the KDOP result
        /// </summary>
        private static bool CurrentLevelKDopIsGoodEnough(List<KDop> currentLevelKDopResult, List<KDop> maxLevelKDopResult, int currentLevel, List<double> ogAreaList)
        {
            // special cases
            if (currentLevelKDopResult.Count() == 0 && maxLevelKDopResult.Count() > 0) return false;

            var totalOGArea = ogAreaList.Sum();
            // Maximum of an empty list would throw, so empty lists fall back to 0.
            double largestOGArea = (ogAreaList.Count() > 0) ? ogAreaList.Max() : 0;


            var allKDOPArea = currentLevelKDopResult.Select(k => k.GetSurfaceArea()).ToList();
            double largestArea = (allKDOPArea.Count() > 0) ? allKDOPArea.Max() : 0;
            var totalArea = allKDOPArea.Sum();

            double volume = currentLevelKDopResult.Select(k => k.GetVolume()).Sum();
            // volume2 is the total volume of the deepest-level reference k-DOPs; each branch below
            // limits how far this level's total may differ from it.
            double volume2 = maxLevelKDopResult.Select(k => k.GetVolume()).Sum();

            //To avoid thin structure, add condition
            if (currentLevel == 0)
            {
                // At level 0 the allowed gap is a fifth of the reference volume, but at least 2.
                // Example: volume2 = 50 gives 10, so volume = 58 passes if the k-DOP surface is
                // under three times the original area. With both lists empty, 0 passes and level 0
                // is accepted with nothing to add.
                var volumeThresh = Math.Max(volume2 / 5, 2);
                var totalAreaDivisionThresh = 3;
                return Math.Abs(volume - volume2) < volumeThresh
                    && ((totalArea / totalOGArea) < totalAreaDivisionThresh);
            }

            // The last level allows a fifth of the reference, with 6 as the minimum.
            if (currentLevel == 6)
            {
                var volumeThresh = Math.Max(volume2 / 5, 6);
                return Math.Abs(volume - volume2) < volumeThresh;
            }
            else
            {
                // Middle levels allow a tenth of the reference, kept within 2 to 10. Example:
                // volume2 = 150 gives 15, clamped to 10.
                var volumeThresh = Math.Max(volume2 / 10, 2);
                volumeThresh = Math.Min(volumeThresh, 10);
                // The current volume must be non-zero and at most about 1.67 times the reference,
                // and its largest k-DOP surface at most 40 times the largest original polygon. A
                // zero largestArea divides to infinity and passes that last term.
                return volume != 0 && (volume2 / volume) > 0.6 && Math.Abs(volume - volume2) < volumeThresh
                    && (largestOGArea / largestArea > 0.025);
            }
        }

        /// <summary>
        /// Holds one candidate rotation: the matrix, the polygons rotated by it and the k-DOP
        /// volume that chose it.
        /// </summary>
        private struct MyTransformResult
        {
            public Matrix3D transform;
            public List<Polygon> transformPolygon;
            public double volume;
        }
    }
}
