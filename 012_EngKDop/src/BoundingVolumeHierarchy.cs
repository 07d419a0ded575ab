/*
 * Builds a bounding volume hierarchy over a polygon list. The root node holds all polygons.
 * GetSplitPoints gathers candidate cut coordinates from large axis-aligned faces. RecursiveSplit
 * clips each node into two children by axis-aligned planes that CalculateSplit chooses. KDOP walks
 * the tree to a chosen depth and returns a K-DOP for each node there. The split-point lists are
 * shared state, so GetSplitPoints must run before RecursiveSplit for cuts to snap to face
 * positions; otherwise cuts fall back to the vertex mean.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Media.Media3D;

namespace Eng_KDop
{
    public class BoundingVolumeHierarchy
    {
        /// <summary>
        /// Extents along X, Y and Z of the 6-DOP around the large polygons. GetSplitPoints sets
        /// them, and they stay zero until it runs.
        /// </summary>
        public double parentRangeX;
        public double parentRangeY;
        public double parentRangeZ;
        public BinaryTree<List<XYZ[]>> binaryTree = new BinaryTree<List<XYZ[]>>();
        /// <summary>
        /// Polygon tree. The root holds every input polygon, and RecursiveSplit adds children below
        /// it.
        /// </summary>
        public BinaryTree<List<Polygon>> binaryTreePoly = new BinaryTree<List<Polygon>>();
        /// <summary>
        /// Candidate X cut coordinates from faces whose normals point along +X or -X, sorted
        /// ascending and thinned by GetSplitPoints. CalculateSplit reads only those strictly inside
        /// a node's bounds. The Y and Z lists work the same way.
        /// </summary>
        public List<double> x_splitPoint = new List<double>();
        public List<double> y_splitPoint = new List<double>();
        public List<double> z_splitPoint = new List<double>();
        public BoundingVolumeHierarchy(List<Polygon> polygonList)
        {
            // The list is copied, so later adds or removes on the caller's list do not reach the
            // tree; the Polygon objects themselves are shared.
            List<Polygon> initialList = new List<Polygon>(polygonList);
            binaryTreePoly.Root = new BinaryTreeNode<List<Polygon>>(initialList);
        }
        public void GetSplitPoints()
        {
            // Only polygons with area above 0.5 supply cut positions and the parent bounds. If
            // none qualify, the method returns early, leaving all three lists empty and the parent
            // ranges unchanged.
            List<Polygon> largePolygons = binaryTreePoly.Root.Value.Where(p => p.Area() > 0.5).ToList();

            if (largePolygons.Count == 0)
            {
                return;
            }
            //X 
            x_splitPoint.AddRange(largePolygons.Where(p => p.findNormal().IsAlmostEqualTo(XYZ.BasisX)).Select(p => p.vertexArray.Select(pt => pt.X).Average()));
            x_splitPoint.AddRange(largePolygons.Where(p => {
                return p.findNormal().IsAlmostEqualTo(-XYZ.BasisX);
            }).Select(p => p.vertexArray.Select(pt => pt.X).Average()));

            //Y
            y_splitPoint.AddRange(largePolygons.Where(p => p.findNormal().IsAlmostEqualTo(XYZ.BasisY)).Select(p => p.vertexArray.Select(pt => pt.Y).Average()));
            y_splitPoint.AddRange(largePolygons.Where(p => p.findNormal().IsAlmostEqualTo(-XYZ.BasisY)).Select(p => p.vertexArray.Select(pt => pt.Y).Average()));

            //Z 
            z_splitPoint.AddRange(largePolygons.Where(p => p.findNormal().IsAlmostEqualTo(XYZ.BasisZ)).Select(p => p.vertexArray.Select(pt => pt.Z).Average()));
            z_splitPoint.AddRange(largePolygons.Where(p => p.findNormal().IsAlmostEqualTo(-XYZ.BasisZ)).Select(p => p.vertexArray.Select(pt => pt.Z).Average()));

            // Values that round to the same two decimals count as one, and the first in input
            // order is kept: 1.231 and 1.234 both round to 1.23, so only 1.231 stays. The result
            // is then sorted ascending.
            x_splitPoint = x_splitPoint.GroupBy(p => Math.Round(p, 2)).Select(p => p.First()).OrderBy(num => num).ToList();
            y_splitPoint = y_splitPoint.GroupBy(p => Math.Round(p, 2)).Select(p => p.First()).OrderBy(num => num).ToList();
            z_splitPoint = z_splitPoint.GroupBy(p => Math.Round(p, 2)).Select(p => p.First()).OrderBy(num => num).ToList();

            // This 6-DOP spans only the large polygons, so the parent ranges and the trimmed
            // boundaries follow those polygons, not every input polygon.
            KDop currentBound = new KDop(largePolygons, 6);
            this.parentRangeX = currentBound.getDeltaX6();
            this.parentRangeY = currentBound.getDeltaY6();
            this.parentRangeZ = currentBound.getDeltaZ6();
            //Remove splitpoint at same location as parent bound
            x_splitPoint.RemoveAll(pt => Math.Abs(pt - currentBound.Distances[3]) < 0.1);
            x_splitPoint.RemoveAll(pt => Math.Abs(pt - currentBound.Distances[0]) < 0.1);

            y_splitPoint.RemoveAll(pt => Math.Abs(pt - currentBound.Distances[4]) < 0.1);
            y_splitPoint.RemoveAll(pt => Math.Abs(pt - currentBound.Distances[1]) < 0.1);

            z_splitPoint.RemoveAll(pt => Math.Abs(pt - currentBound.Distances[5]) < 0.1);
            z_splitPoint.RemoveAll(pt => Math.Abs(pt - currentBound.Distances[2]) < 0.1);
        }
        /// <summary>
        /// Splits a node only while it holds at least 6 polygons and level is at most maxLevel.
        /// With the default of 8, nodes at levels 0 through 8 can split, so leaves lie at most 9
        /// edges below the root. A false result from CalculateSplit leaves the node a leaf.
        /// </summary>
        public void RecursiveSplit(BinaryTreeNode<List<Polygon>> Node, int level = 0, int maxLevel = 8)
        {
            if (Node.Value.Count >= 6 && level <= maxLevel)
            {
                XYZ axis = new XYZ();
                XYZ point = new XYZ();

                bool success = CalculateSplit(Node.Value, out axis, out point);
                if (!success)
                {
                    return;
                }
                // The plane has the form axis·p + D = 0: axis (1,0,0) with point (3,0,0) gives D =
                // -3, which is the plane x = 3. Because axis is a basis vector, only the matching
                // coordinate of point matters, so CalculateSplit can leave the other two at zero.
                double planeD = -((axis.X * point.X) + (axis.Y * point.Y) + (axis.Z * point.Z));
                Plane splittingPlane = new Plane(axis, planeD);
                // The same plane with its normal and D negated, so clipping against it yields the
                // other half.
                Plane splittingPlaneInv = new Plane(-axis, -planeD);


                // Each child gets the list produced by clipping the node's polygons against its
                // plane, while the parent keeps its own list.
                List<Polygon> leftPolygonList = Sectioning.ClipPolygonsByPlane(Node.Value, splittingPlane).ToList();
                List<Polygon> rightPolygonList = Sectioning.ClipPolygonsByPlane(Node.Value, splittingPlaneInv).ToList();
                Node.Left = new BinaryTreeNode<List<Polygon>>(leftPolygonList);
                Node.Right = new BinaryTreeNode<List<Polygon>>(rightPolygonList);

                // Both children get the same incremented level, so level counts edges from the
                // root.
                level += 1;
                RecursiveSplit(Node.Left, level, maxLevel);
                RecursiveSplit(Node.Right, level, maxLevel);
            }

        }
        /// <summary>
        /// Gathers K-DOPs for the nodes finalLevel deep, counting currentLevel from Node. A leaf
        /// reached earlier is bounded as if it were at finalLevel, so shallow branches still
        /// contribute. Results is passed by ref, so with doCombine on, a non-final node replaces it
        /// with the combined list and drops anything the caller had put in it.
        /// </summary>
        public void KDOP(BinaryTreeNode<List<Polygon>> Node, int currentLevel, int finalLevel, ref List<KDop> Results, int K = 6, bool doCombine = true)
        {
            if (currentLevel == finalLevel)
            {
                if (Node != null)
                {
                    if (Node.Value != null && Node.Value.Count != 0)
                    {
                        KDop tempKDopLeaf = new KDop(Node.Value, K);
                        // In WPF, new Matrix3D() is the identity, so a fresh leaf DOP carries no
                        // transform. CombineKDOP inverts this matrix later.
                        tempKDopLeaf.transform = new Matrix3D();
                        Results.Add(tempKDopLeaf);
                    }
                }
                return;

            }
            // Each child fills its own list so the two sides can be compared in CombineKDOP. An
            // empty or null child leaves its list empty.
            List<KDop> rightDOPList = new List<KDop>();
            List<KDop> leftDOPList = new List<KDop>();
            if (Node.Left != null)
            {
                if (Node.Left.Value != null)
                {
                    if (Node.Left.Value.Count > 0)
                    {
                        KDOP(Node.Left, currentLevel + 1, finalLevel, ref leftDOPList, K, doCombine);
                    }
                }
            }
            if (Node.Right != null)
            {
                if (Node.Right.Value != null)
                {
                    if (Node.Right.Value.Count > 0)
                    {
                        KDOP(Node.Right, currentLevel + 1, finalLevel, ref rightDOPList, K, doCombine);
                    }
                }
            }
            if (Node.Left == null && Node.Right == null)
            {
                // A leaf above finalLevel calls itself with currentLevel set to finalLevel, which
                // adds its own DOP to the right-hand list.
                KDOP(Node, finalLevel, finalLevel, ref rightDOPList, K, doCombine);
            }
            if (doCombine)
            {
                Results = CombineKDOP(leftDOPList, rightDOPList, K);
            }
            else
            {
                Results.AddRange(leftDOPList);
                Results.AddRange(rightDOPList);
            }
        }
        /// <summary>
        /// Merges two DOP lists. If either list holds more than 48 DOPs, the two are only
        /// concatenated, which keeps the pairwise test to at most 48 × 48 pairs. Otherwise, DOPs in
        /// no matching pair pass through unchanged, and each matching pair becomes one DOP over
        /// both sets of faces. For example, with rightPolygonList [A, B], leftPolygonList [C] and
        /// only A matching C, the result is [B, merged A+C]. A DOP that matches two partners ends
        /// up in two merged DOPs.
        /// </summary>
        private List<KDop> CombineKDOP( List<KDop> rightPolygonList, List<KDop> leftPolygonList, int K = 6)
        {
            List<KDop> tempCombineDOP = new List<KDop>(leftPolygonList);
            tempCombineDOP.AddRange(rightPolygonList);

            if (rightPolygonList.Count() <= 48 && leftPolygonList.Count <= 48)
            {

                tempCombineDOP = new List<KDop>();
                List<int> indiceLeft = new List<int>();
                List<int> indiceRight = new List<int>();
                foreach (KDop right in rightPolygonList)
                {
                    foreach (KDop left in leftPolygonList)
                    {
                        bool combineSuccess = KDOPIsCombinable(right, left);
                        if (combineSuccess)
                        {
                            // The indices are recorded in step, so entry i of indiceRight and
                            // entry i of indiceLeft name one matching pair.
                            indiceRight.Add(rightPolygonList.IndexOf(right));
                            indiceLeft.Add(leftPolygonList.IndexOf(left));
                        }
                    }
                }
                for (int i = 0; i < rightPolygonList.Count(); i++)
                {
                    if (!indiceRight.Exists(ri => ri == i))
                    {
                        tempCombineDOP.Add(rightPolygonList[i]);
                    }
                }
                for (int i = 0; i < leftPolygonList.Count(); i++)
                {
                    if (!indiceLeft.Exists(li => li == i))
                    {
                        tempCombineDOP.Add(leftPolygonList[i]);
                    }
                }


                for (int i = 0; i < indiceLeft.Count(); i++)
                {
                    KDop rKDOP = rightPolygonList[indiceRight[i]];
                    KDop lKDOP = leftPolygonList[indiceLeft[i]];
                    List<Polygon> tempL = rKDOP.GetKDopAsPolygons();
                    Matrix3D tempMatrix = rKDOP.transform;
                    // Matrix3D is a value type, so Invert changes only this local copy and the
                    // DOP's own transform stays as it was. A matrix with no inverse makes Invert
                    // throw.
                    tempMatrix.Invert();
                    Program.TransformSolid(tempMatrix, tempL);
                    List<Polygon> tempR = lKDOP.GetKDopAsPolygons();
                    Matrix3D tempMatrix2 =lKDOP.transform;
                    tempMatrix2.Invert();
                    Program.TransformSolid(tempMatrix2, tempR);
                    tempL.AddRange(tempR);

                    // The merged DOP is built from the vertex arrays of both sets of face
                    // polygons, so it encloses the vertices of both DOPs.
                    KDop mergedKDop = new KDop(tempL.Select(p => p.vertexArray).ToList(), K);
                    tempCombineDOP.Add(mergedKDop);
                }
                return tempCombineDOP;
            }

            return tempCombineDOP;
        }
        /// <summary>
        /// Returns true at the first face of k1 that matches any face of k2 under
        /// PolygonIsCombinable. The cost grows with the product of the two face counts.
        /// </summary>
        private bool KDOPIsCombinable(KDop k1, KDop k2)
        {
            List<Polygon> leftPolyL = k1.GetKDopAsPolygons();
            List<Polygon> rightPolyL = k2.GetKDopAsPolygons();
            foreach (Polygon p1 in leftPolyL)
            {
                foreach (Polygon p2 in rightPolyL)
                {
                    if (PolygonIsCombinable(p1, p2))
                    {
                        return true;
                    }
                }
            }
            return false;
        }
        /// <summary>
        /// Two faces match when |d1 + d2| is under 0.2 and the minimum and maximum of their
        /// vertices agree within 0.05 on every axis. For example, d1 = 3.0 and d2 = -2.9 pass the
        /// first test (0.1), while d1 = d2 = 3.0 fail it (6.0).
        /// </summary>
        private bool PolygonIsCombinable(Polygon p1, Polygon p2)
        {
            // The normals are recomputed from the vertices and written back onto both polygons
            // before GetD is read.
            p1.normal = XYZ.FindNormalFromVertices(p1.vertexArray);
            p2.normal = XYZ.FindNormalFromVertices(p2.vertexArray);
            //If combinable, they have the same x y z min and max. Then combine the KDOP.
            double d1 = p1.GetD();

            double d2 = p2.GetD();
            if (Math.Abs(d1 + d2) < 0.2)
            {
                double A1 = p1.Area();
                double A2 = p2.Area();
                IEnumerable<double> XpointsOne = p1.vertexArray.Select(p => p.X);
                IEnumerable<double> YpointsOne = p1.vertexArray.Select(p => p.Y);
                IEnumerable<double> ZpointsOne = p1.vertexArray.Select(p => p.Z);

                IEnumerable<double> XpointsTwo = p2.vertexArray.Select(p => p.X);
                IEnumerable<double> YpointsTwo = p2.vertexArray.Select(p => p.Y);
                IEnumerable<double> ZpointsTwo = p2.vertexArray.Select(p => p.Z);
                double toleranceX = 0.05;
                double toleranceY = 0.05;
                double toleranceZ = 0.05;



                // All six tolerances are 0.05: minimum X values of 1.00 and 1.04 agree, while 1.00
                // and 1.06 do not.
                bool bool1 = almostEqual(XpointsOne.Min(), XpointsTwo.Min(), toleranceX);
                bool bool2 = almostEqual(YpointsOne.Min(), YpointsTwo.Min(), toleranceX);
                bool bool3 = almostEqual(ZpointsOne.Min(), ZpointsTwo.Min(), toleranceZ);
                bool bool4 = almostEqual(XpointsOne.Max(), XpointsTwo.Max(), toleranceZ);
                bool bool5 = almostEqual(YpointsOne.Max(), YpointsTwo.Max(), toleranceY);
                bool bool6 = almostEqual(ZpointsOne.Max(), ZpointsTwo.Max(), toleranceY);

                if (bool1 && bool2 && bool3 && bool4 && bool5 && bool6)
                {
                    return true;
                    


                }
                return false;
            }
            return false;
        }

        /// <summary>
        /// The comparison is strict, so a difference equal to tol counts as not equal.
        /// </summary>
        public static bool almostEqual(double a, double b, double tol)
        {
            return Math.Abs(a - b) < tol;
        }
        /// <summary>
        /// True when at least two of the three are true: (true, false, true) passes through a
        /// &amp;&amp; (b || c), while (false, false, true) gives false.
        /// </summary>
        public static bool AtLeastTwo(bool a, bool b, bool c)
        {
            return (a && (b || c)) || (b && c);
        }

        /// <summary>
        /// A lone node returns 0. A root whose only child is a leaf returns 1: the child gives 0,
        /// the missing side gives -1, and one is added.
        /// </summary>
        public int findHeight(BinaryTreeNode<List<Polygon>> aNode)
        {

            // If the node is Null
            if (aNode == null)

                // Return -1 for length of the path... this will be added to actual node links so 0 is returned for leaves
                return -1;

            // Get the length of the paths where this node uses either its left or right links (if any... null links are checked)
            int leftPath = findHeight(aNode.Left);
            int rightPath = findHeight(aNode.Right);

            // Return the longest path... this is based on edge length and so does not count the actual node, just any links
            if (leftPath > rightPath)
                return (leftPath + 1);

            return (rightPath + 1);

        }
        /// <summary>
        /// Picks a cutting axis and a point on it for one node, or returns false to stop splitting.
        /// The first choice is the axis with strictly the most face cut positions inside the node,
        /// if the node is wider than 0.5 along it. Otherwise the method cuts through the vertex
        /// mean on each axis and compares the total 6-DOP volume of the two halves. It takes the
        /// smallest total and snaps to the nearest cut position when that axis has any.
        /// </summary>
        private bool CalculateSplit(List<Polygon> PolygonList, out XYZ SplitAxis, out XYZ SplitPoint)
        {
            SplitPoint = new XYZ();
            SplitAxis = new XYZ();
            KDop currentBound = new KDop(PolygonList, 6);
            double deltaX = currentBound.getDeltaX6();
            double deltaY = currentBound.getDeltaY6();
            double deltaZ = currentBound.getDeltaZ6();



            // A node narrower than 0.1 on all three axes is too small to cut; returning false
            // makes RecursiveSplit stop this branch.
            if (deltaX < 0.1 && deltaY < 0.1 && deltaZ < 0.1)
            {
                //Not valid splitplane
                return false;
            }
            double varXsplit;
            double varYsplit;
            double varZsplit;





            double xSum = 0;
            double ySum = 0;
            double zSum = 0;
            List<XYZ> xProjectedPoints = new List<XYZ>();
            List<XYZ> yProjectedPoints = new List<XYZ>();
            List<XYZ> zProjectedPoints = new List<XYZ>();

            // The projection planes pass through the origin, normal to X, Y and Z; the variance of
            // each projected set feeds the axis choice below.
            PlaneOld projectPlaneX = new PlaneOld(new XYZ(1, 0, 0), new XYZ(0, 0, 0));
            PlaneOld projectPlaneY = new PlaneOld(new XYZ(0, 1, 0), new XYZ(0, 0, 0));
            PlaneOld projectPlaneZ = new PlaneOld(new XYZ(0, 0, 1), new XYZ(0, 0, 0));

            foreach (Polygon p in PolygonList)
            {
                foreach (XYZ xyz in p.vertexArray)
                {
                    xSum += xyz.X;
                    ySum += xyz.Y;
                    zSum += xyz.Z;

                    xProjectedPoints.Add(XYZ.ProjectOnto(projectPlaneX, xyz));
                    yProjectedPoints.Add(XYZ.ProjectOnto(projectPlaneY, xyz));
                    zProjectedPoints.Add(XYZ.ProjectOnto(projectPlaneZ, xyz));
                }

            }
            // Mean of all vertices. A vertex shared by adjacent polygons is counted once per
            // polygon, and all three sums divide by the same vertex count.
            XYZ averageXYZPoint = new XYZ(xSum / xProjectedPoints.Count, ySum / yProjectedPoints.Count, zSum / zProjectedPoints.Count);
            // Each score is the summed per-component variance of one projected set. The highest
            // score wins, and any tie falls to Z. Every later branch overwrites this axis except
            // the similar-volume case.
            varXsplit = VarianceXYZ(xProjectedPoints);
            varYsplit = VarianceXYZ(yProjectedPoints);
            varZsplit = VarianceXYZ(zProjectedPoints);

            //Compare variance and select axis with the highest variance.
            if (varXsplit > varYsplit && varXsplit > varZsplit)
            {
                SplitAxis = new XYZ(1, 0, 0);
            }
            else if (varYsplit > varXsplit && varYsplit > varZsplit)
            {
                SplitAxis = new XYZ(0, 1, 0);
            }
            else
            {
                SplitAxis = new XYZ(0, 0, 1);
            }

            //Split along Split axis through the average of the points
            List<double> tempXPoints = x_splitPoint.Where(x => x > currentBound.Distances[0] && x < currentBound.Distances[3]).ToList();
            List<double> tempYPoints = y_splitPoint.Where(y => y > currentBound.Distances[1] && y < currentBound.Distances[4]).ToList();
            List<double> tempZPoints = z_splitPoint.Where(z => z > currentBound.Distances[2] && z < currentBound.Distances[5]).ToList();
            int xCount = tempXPoints.Count();
            int yCount = tempYPoints.Count();
            int zCount = tempZPoints.Count();

            // An axis wins only with strictly more inner positions than both others and an extent
            // above 0.5, so a tie such as xCount = yCount = 2 falls through to the volume test.
            // The position nearest the mean is chosen: candidates 1.0 and 4.0 with a mean X of 3.2
            // give 4.0, which is 0.8 away against 2.2.
            if (xCount > 0 && xCount > yCount && xCount > zCount && deltaX > 0.5)
            {
                SplitAxis = XYZ.BasisX;
                double targetX = averageXYZPoint.X;
                double x = tempXPoints.OrderBy(p => Math.Abs(p - targetX)).First();
                SplitPoint = new XYZ(x, 0, 0);
                return true;
            }
            else if (yCount > 0 && yCount > xCount && yCount > zCount && deltaY > 0.5)
            {
                SplitAxis = XYZ.BasisY;
                double targetY = averageXYZPoint.Y;
                double y = tempYPoints.OrderBy(p => Math.Abs(p - targetY)).First();
                SplitPoint = new XYZ(0, y, 0);
                return true;
            }
            else if (zCount > 0 && zCount > xCount && zCount > yCount && deltaZ > 0.5)
            {
                SplitAxis = XYZ.BasisZ;
                double targetZ = averageXYZPoint.Z;
                double z = tempZPoints.OrderBy(p => Math.Abs(p - targetZ)).First();
                SplitPoint = new XYZ(0, 0, z);
                return true;
            }
            else
            {
                // The fallback point is the vertex mean; the branches below may replace it with a
                // snapped cut position.
                SplitPoint = averageXYZPoint;
                double D = -((XYZ.BasisX.X * averageXYZPoint.X) + (XYZ.BasisX.Y * averageXYZPoint.Y) + (XYZ.BasisX.Z * averageXYZPoint.Z));
                Plane SplittingPlane = new Plane(XYZ.BasisX, D);
                Plane SplittingPlaneInv = new Plane(-XYZ.BasisX, -D);


                List<Polygon> ClippedSolidLeft = Sectioning.ClipPolygonsByPlane(PolygonList, SplittingPlane);
                List<Polygon> ClippedSolidRight = Sectioning.ClipPolygonsByPlane(PolygonList, SplittingPlaneInv);
                // Sum of the two halves' 6-DOP volumes for a cut through the mean normal to X; a
                // smaller sum means the halves are bounded more tightly. Y and Z are tried the
                // same way below.
                double VolumeRatioX = new KDop(ClippedSolidLeft, 6).GetVolume() + new KDop(ClippedSolidRight, 6).GetVolume();

                double D2 = -((XYZ.BasisY.X * averageXYZPoint.X) + (XYZ.BasisY.Y * averageXYZPoint.Y) + (XYZ.BasisY.Z * averageXYZPoint.Z));
                Plane SplittingPlane2 = new Plane(XYZ.BasisY, D2);
                Plane SplittingPlaneInv2 = new Plane(-XYZ.BasisY, -D2);


                List<Polygon> ClippedSolidLeft2 = Sectioning.ClipPolygonsByPlane(PolygonList, SplittingPlane2);
                List<Polygon> ClippedSolidRight2 = Sectioning.ClipPolygonsByPlane(PolygonList, SplittingPlaneInv2);
                double VolumeRatioY = new KDop(ClippedSolidLeft2, 6).GetVolume() + new KDop(ClippedSolidRight2, 6).GetVolume();

                double D3 = -((XYZ.BasisZ.X * averageXYZPoint.X) + (XYZ.BasisZ.Y * averageXYZPoint.Y) + (XYZ.BasisZ.Z * averageXYZPoint.Z));
                Plane SplittingPlane3 = new Plane(XYZ.BasisZ, D3);
                Plane SplittingPlaneInv3 = new Plane(-XYZ.BasisZ, -D3);


                List<Polygon> ClippedSolidLeft3 = Sectioning.ClipPolygonsByPlane(PolygonList, SplittingPlane3);
                List<Polygon> ClippedSolidRight3 = Sectioning.ClipPolygonsByPlane(PolygonList, SplittingPlaneInv3);
                double VolumeRatioZ = new KDop(ClippedSolidLeft3, 6).GetVolume() + new KDop(ClippedSolidRight3, 6).GetVolume();
                double MaxRatio = Math.Max(VolumeRatioX, Math.Max(VolumeRatioY, VolumeRatioZ));
                //If ratio are similar, set splitPoint, else select best ratio
                if (MaxRatio - VolumeRatioX < MaxRatio*0.05 && MaxRatio - VolumeRatioY < MaxRatio * 0.05 && MaxRatio - VolumeRatioZ < MaxRatio * 0.05)
                {
                    if (xCount > 0 && SplitAxis.IsAlmostEqualTo(XYZ.BasisX))
                    {
                        double targetX = averageXYZPoint.X;
                        double x = tempXPoints.OrderBy(p => Math.Abs(p - targetX)).First();
                        SplitPoint = new XYZ(x, 0, 0);
                    }
                    if (yCount > 0 && SplitAxis.IsAlmostEqualTo(XYZ.BasisY))
                    {
                        double targetY = averageXYZPoint.Y;
                        double y = tempYPoints.OrderBy(p => Math.Abs(p - targetY)).First();

                        SplitPoint = new XYZ(0, y, 0);
                    }
                    if (zCount > 0 && SplitAxis.IsAlmostEqualTo(XYZ.BasisZ))
                    {
                        double targetZ = averageXYZPoint.Z;
                        double z = tempZPoints.OrderBy(p => Math.Abs(p - targetZ)).First();

                        SplitPoint = new XYZ(0, 0, z);
                    }


                }
                else if (VolumeRatioX < VolumeRatioY && VolumeRatioX < VolumeRatioZ && deltaX > 0.1)
                {
                    SplitAxis = XYZ.BasisX;
                    if (xCount > 0)
                    {
                        double targetX = averageXYZPoint.X;
                        double x = tempXPoints.OrderBy(p => Math.Abs(p - targetX)).First();
                        SplitPoint = new XYZ(x, 0, 0);
                    }
                }
                else if (VolumeRatioY < VolumeRatioX && VolumeRatioY < VolumeRatioZ && deltaY > 0.1)
                {
                    SplitAxis = XYZ.BasisY;
                    if (yCount > 0)
                    {
                        double targetY = averageXYZPoint.Y;
                        double y = tempYPoints.OrderBy(p => Math.Abs(p - targetY)).First();
                        SplitPoint = new XYZ(0, y, 0);
                    }
                }
                else if (VolumeRatioZ < VolumeRatioX && VolumeRatioZ < VolumeRatioY && deltaZ > 0.1)
                {
                    SplitAxis = XYZ.BasisZ;
                    if (zCount > 0)
                    {
                        double targetZ = averageXYZPoint.Z;
                        double z = tempZPoints.OrderBy(p => Math.Abs(p - targetZ)).First();
                        SplitPoint = new XYZ(0, 0, z);
                    }

                }
                else
                {
                    return false;
                }
            }
            return true;
        }
        /// <summary>
        /// Adds the population variances of the X, Y and Z components of the points, so spread in
        /// any component raises the score.
        /// </summary>
        private double VarianceXYZ(List<XYZ> projectedPoint)
        {
            double[] varX = new double[projectedPoint.Count];
            double[] varY = new double[projectedPoint.Count];
            double[] varZ = new double[projectedPoint.Count];

            for (int i = 0; i < projectedPoint.Count; ++i)
            {
                varX[i] = projectedPoint[i].X;
                varY[i] = projectedPoint[i].Y;
                varZ[i] = projectedPoint[i].Z;
            }


            return Variance(varX) + Variance(varY) + Variance(varZ);

        }

        /// <summary>
        /// Population variance, dividing by the count: values 1 and 3 have mean 2 and squared
        /// deviations 1 + 1, giving 2 / 2 = 1. An empty array gives 0 / 0, which is NaN.
        /// </summary>
        private double Variance(double[] values)
        {
            double Average = values.Sum() / values.Length;
            double Variance = 0;
            foreach (double value in values)
            {
                Variance += (value - Average) * (value - Average);
            }
            return Variance / (values.Length);

        }
    }
}
