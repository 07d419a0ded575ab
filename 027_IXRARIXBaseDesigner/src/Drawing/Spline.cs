/*
 * Holds a 2D cubic Bezier spline as three parallel arrays: Knots the curve passes through,
 * ControlPoints as the handles, and CombinedKnotsCps, the four-slot-per-segment layout built from
 * the other two. Editing methods change Knots or ControlPoints and then call
 * CreateCombinedKnotsCps, which rebuilds the combined array and, when fewer than two handles
 * exist, first derives them from the knots with CreateControlPoints2D using Tension. ShapeScale is
 * applied only to the combined array, so Knots and ControlPoints stay unscaled and lookups into
 * the combined array scale them first. Move, Rotate and Reverse change all three arrays in step
 * without a rebuild.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing.Drawing2D;
using System.Linq;
using System.Windows.Forms;

namespace IXRARIX.BaseDesigner.Drawing
{
    /// <summary>
    /// Represents an entity in 3D space
    /// </summary>
    [DisplayName("Spline")]
    public class Spline : Shape, IConnectable
    {
        /// <summary>
        /// Points the curve passes through, unscaled; at least two are needed before the combined
        /// array can be built.
        /// </summary>
        public Vector3[] Knots;

        /// <summary>
        /// Total handle length factor for derived handles, split between a knot's two handles by
        /// the neighbouring chord lengths; 0 puts both handles on the knot.
        /// </summary>
        public double Tension;

        /// <summary>
        /// Handles in curve order, unscaled: with more than two knots each interior knot has an
        /// incoming and an outgoing handle.
        /// </summary>
        public Vector3[] ControlPoints;

        /// <summary>
        /// When true, segment construction wraps from the last knot back to the first.
        /// </summary>
        public bool Closed;

        /// <summary>
        /// Each segment takes four slots, knot, cp, cp, knot, so a knot shared by two segments
        /// appears twice. For 3 knots open: k0, c0, c0, k1, k1, c1, c1, k2.
        /// </summary>
        public Vector3[] CombinedKnotsCps; // Order: knot, cp, cp, knot, knot, cp, cp, knot, etc

        public Spline(int id) : base(id)
        {
            Tension = 0.5f;
            Closed = false;
        }

        /// <summary>
        /// This constructor does not chain to the id constructor, so Tension is set here and Closed
        /// keeps its default of false. Input k0,c0,c0,k1,k1,c1,c1,k2 yields Knots k0,k1,k2 and
        /// ControlPoints c0,c0,c1,c1.
        /// </summary>
        public Spline(int id, Vector3[] CombinedKnotandControlPoints)
        {
            ID = id;
            Tension = 0.5f;
            CombinedKnotsCps = CombinedKnotandControlPoints;
            List<Vector3> knots = new List<Vector3>();
            List<Vector3> ControlPoints = new List<Vector3>();
            for (int i = 0; i < CombinedKnotsCps.Length; i++)
            {
                // Splits the combined array back out, so the input is expected to follow the knot,
                // cp, cp, knot layout of each segment; a segment's end knot is skipped unless it is
                // the last one, since the next segment repeats it.
                if (i % 4 == 0 || i == CombinedKnotsCps.Length - 1)
                {
                    knots.Add(CombinedKnotsCps[i]);
                }
                else if (i % 4 != 3)
                {
                    ControlPoints.Add(CombinedKnotsCps[i]);
                }
            }
            Knots = knots.ToArray();
            this.ControlPoints = ControlPoints.ToArray();
        }

        private Spline() //Needed for json deserialization
        {
        }

        [Browsable(true)]
        [ReadOnly(true)]
        [System.ComponentModel.Category("DEBUG")]
        public int ConnectionID { get; set; }

        public LineCap StartCap { get; set; }
        public LineCap EndCap { get; set; }

        public List<LineBreak> Breaks { get; set; }

        /// <summary>
        /// Derives handles from Knots. With more than two knots it sets both ControlPoints and
        /// CombinedKnotsCps; with two knots it sets only two ControlPoints and leaves the combined
        /// array to CreateCombinedKnotsCps. At least two knots are required.
        /// </summary>
        public void CreateControlPoints2D()
        {
            if (Knots.Length > 2)
            {
                var knots = new List<Vector3>();
                var controlPoints = new List<Vector3>();


                if (Closed)
                {
                    //loop', need one additional knot and a control point between last and first knot.
                    //Takes form of knotLast, CompPt[LastIndex], CompPt[0], know[0], CompPt[1]
                    knots.AddRange(Knots);
                    // The first two knots are appended so the triples below run past the seam and
                    // back to the start.
                    knots.Add(Knots[0]);
                    knots.Add(Knots[1]);
                }
                else
                {
                    //'normal' curve
                    knots.AddRange(Knots);
                }

                var controlpts = new List<Vector3>();
                if (Closed == false)
                {
                    //'normal' curve calculation
                    for (int i = 0; i < knots.Count - 2; i++)
                    {
                        // Each triple gives the two handles around its middle knot, so n knots
                        // give 2(n-2) handles; with 4 knots these are a1,a2 around k1 and b1,b2
                        // around k2.
                        controlpts.AddRange(getControlPoints2D(knots[i], knots[i + 1], knots[i + 2]));
                    }
                }
                else
                {
                    //'loop' calculation
                    for (int i = 0; i < knots.Count - 1; i++)
                    {
                        controlpts.AddRange(getControlPoints2D(knots[i], knots[(i + 1) % knots.Count], knots[(i + 2) % knots.Count]));
                    }
                    //remove duplicate first knot at end
                    knots.RemoveAt(knots.Count - 1);
                }

                // The first segment, and the last one of an open curve, use one handle twice; a
                // middle segment uses one knot's outgoing handle and the next knot's incoming
                // handle, then steps past both. With 4 knots this gives k0,a1,a1,k1; k1,a2,b1,k2;
                // k2,b2,b2,k3.
                int iterControlPts = 0;

                for (int i = 0; i < knots.Count - 1; i++)
                {
                    if (i == 0) //first one get an additional cp
                    {
                        controlPoints.Add(knots[i]);
                        controlPoints.Add(controlpts[iterControlPts]);
                        controlPoints.Add(controlpts[iterControlPts]);
                        controlPoints.Add(knots[i + 1]);
                    }
                    //last one, if an open polyline, get an additional cp
                    else if (!Closed && i == knots.Count - 2)
                    {
                        //last one, get additional cp                    
                        controlPoints.Add(knots[i]);
                        controlPoints.Add(controlpts[iterControlPts]);
                        controlPoints.Add(controlpts[iterControlPts]);
                        controlPoints.Add(knots[i + 1]);
                    }
                    else
                    {
                        //2 cps.
                        controlPoints.Add(knots[i]);
                        controlPoints.Add(controlpts[iterControlPts]);
                        controlPoints.Add(controlpts[iterControlPts + 1]);
                        controlPoints.Add(knots[i + 1]);
                        iterControlPts++;
                    }

                    iterControlPts++;
                }

                this.CombinedKnotsCps = controlPoints.ToArray();
                this.ControlPoints = controlpts.ToArray();
            }
            else
            {
                //only first and last knot, create evenly spaced control points to the right (rotated 90) of the spline, :3 units away
                var forward = Knots[1] - Knots[0];
                if (forward.Magnitude > 0)
                {
                    forward.Normalize();
                }

                // Crossing with +Z gives a perpendicular in the XY plane, and a negative-Y result
                // is flipped, so the handles always sit on the non-negative-Y side; forward (1,0)
                // yields (0,1). Coincident knots give a zero vector, which leaves the handles on
                // the knots.
                var right = forward.CrossProduct(new Vector3(0, 0, 1));
                if (right.Y < 0) right = new Vector3(-right.X, -right.Y, 0);

                var cp1 = Knots[0] + 3 * right;
                var cp2 = Knots[1] + 3 * right;
                ControlPoints = new Vector3[] { cp1, cp2 };
            }
        }
        /// <summary>
        /// Returns two handles, at Z=0, for an arc between two points. The segment is scaled by
        /// 0.75 with its midpoint as basepoint and then pushed along (-v.Y, v.X), a quarter turn
        /// counter-clockwise from start-to-end, by d/4 when dynamic or by curveHeight otherwise.
        /// Points 8 apart get a dynamic offset of 2, and coincident points get a zero offset
        /// direction.
        /// </summary>
        public static Vector3[] CPsForWireArc(Vector3 start, Vector3 end, bool dynamic, double curveHeight)
        {
            Vector3 v = (end - start);
            v.Z = 0;
            double d = v.Magnitude;
            if (d > 0)
            {
                v.Normalize();
            }
            Vector3 cpDirection = new Vector3(-v.Y, v.X, 0);

            var handleLine = new Polyline(-1, new Vector3[] { start, end });
            for (int i = 0; i < handleLine.Vertices.Length; i++) { handleLine.Vertices[i].Z = 0; }
            var basepoint = handleLine.Vertices[0] + v * d / 2;
            handleLine.Scale(basepoint, 0.75, 0.75);
            handleLine.Move(cpDirection * (dynamic ? d / 4 : curveHeight));

            return handleLine.Vertices;
        }

        private Vector3 EndCP(Vector3 end, Vector3 nexttoend)
        {
            Vector3 direction = Knots[1] - Knots[0];
            double magnitude = direction.Magnitude / 2;
            if (magnitude > 0)
            {
                direction.Normalize();
            }
            if (Math.Abs(direction.X) > Math.Abs(direction.Y))
            {
                direction.Y = 0;
            }
            else
            {
                direction.X = 0;
            }
            direction.Z = 0;
            return end + direction * magnitude;
        }

        /// <summary>
        /// Does nothing with fewer than two knots. With fewer than two handles it derives them,
        /// recurses once and returns, so the scale is applied by the inner call and not twice.
        /// </summary>
        public void CreateCombinedKnotsCps()
        {
            if (Knots.Length > 1)
            {
                if (ControlPoints != null && ControlPoints.Length > 1)
                {
                    if (Knots.Length > 2)
                    {
                        var knots = new List<Vector3>();
                        var controlPoints = new List<Vector3>();

                        if (Closed)
                        {
                            //loop', need one additional knot and a control point between last and first knot.
                            //Takes form of knotLast, CompPt[LastIndex], CompPt[0], know[0], CompPt[1]
                            knots.AddRange(Knots);
                            // The two wrap knots let the segment loop continue past the last knot
                            // back to the start, so ControlPoints must be long enough for the
                            // extra segments.
                            knots.Add(Knots[0]);
                            knots.Add(Knots[1]);


                        }
                        else
                        {
                            //'normal' curve
                            knots.AddRange(Knots);
                        }

                        // Same handle walk as in CreateControlPoints2D, but it reads the stored
                        // ControlPoints.
                        int iterControlPts = 0;

                        for (int i = 0; i < knots.Count - 1; i++)
                        {
                            if (i == 0) //first one get an additional cp
                            {
                                controlPoints.Add(knots[i]);
                                controlPoints.Add(ControlPoints[iterControlPts]);
                                controlPoints.Add(ControlPoints[iterControlPts]);
                                controlPoints.Add(knots[i + 1]);
                            }
                            //last one, if an open polyline, get an additional cp
                            else if (!Closed && i == knots.Count - 2)
                            {
                                //last one, get additional cp                    
                                controlPoints.Add(knots[i]);
                                controlPoints.Add(ControlPoints[iterControlPts]);
                                controlPoints.Add(ControlPoints[iterControlPts]);
                                controlPoints.Add(knots[i + 1]);
                            }
                            else
                            {
                                //2 cps.
                                controlPoints.Add(knots[i]);
                                controlPoints.Add(ControlPoints[iterControlPts]);
                                controlPoints.Add(ControlPoints[iterControlPts + 1]);
                                controlPoints.Add(knots[i + 1]);
                                iterControlPts++;
                            }

                            iterControlPts++;
                        }

                        CombinedKnotsCps = controlPoints.ToArray();
                    }
                    else
                    {
                        // Two knots form one segment, k0, cp0, cp1, k1, which is the only shape
                        // SplineLineAtTime accepts.
                        var pts = new List<Vector3>();

                        pts.Add(Knots[0]);
                        pts.Add(ControlPoints[0]);
                        pts.Add(ControlPoints[1]);
                        pts.Add(Knots[1]);

                        CombinedKnotsCps = pts.ToArray();
                    }
                }
                else
                {
                    CreateControlPoints2D();
                    CreateCombinedKnotsCps();
                    return;
                }
                applyScale();
            }
        }

        /// <summary>
        /// Reads slots 1 and 2 of each four-slot segment, so the doubled handle of an end segment
        /// appears twice; k0,c0,c0,k1 gives c0,c0.
        /// </summary>
        public Vector3[] GetCPsFromCombined() //controlpts only
        {
            List<Vector3> cps = new List<Vector3>();
            int counter = 0;
            for (int i = 0; i < CombinedKnotsCps.Length; i++)
            {
                if (counter == 1 || counter == 2)
                {
                    cps.Add(CombinedKnotsCps[i]);
                }

                counter++;
                if (counter > 3)
                {
                    counter = 0;
                }
            }

            return cps.ToArray();
        }
        /// <summary>
        /// Scales each combined point about Basepoint by ShapeScale. With ShapeScale 2 and
        /// Basepoint (1,1), (3,1) becomes (5,1).
        /// </summary>
        private void applyScale()
        {
            if (ShapeScale != 1 && CombinedKnotsCps != null)
            {
                for (int i = 0; i < CombinedKnotsCps.Length; i++)
                {
                    CombinedKnotsCps[i] = ScaledPoint(CombinedKnotsCps[i]);
                }
            }
        }

        private Vector3 ScaledPoint(Vector3 point)
        {
            return ShapeScale != 1 ? (point - Basepoint) * ShapeScale + Basepoint : point;
        }

        /// <summary>
        /// Finds the handle on the other side of the same knot. The handle's scaled position is
        /// looked up in the combined array: if a knot precedes it there, it is an outgoing handle
        /// and its partner is the previous handle (or the next one for handle 0); otherwise its
        /// partner is the next handle. Returns -1 if the point is not found or sits at slot 0. With
        /// 4 knots, a2 maps to a1 and b1 to b2.
        /// </summary>
        private int FindIndexOfMirrorCP(int cp)
        {
            Vector3 cpPos = ScaledPoint(ControlPoints[cp]);
            int index = -1;
            for (int i = 0; i < CombinedKnotsCps.Length; i++)
            {
                if (CombinedKnotsCps[i] == cpPos)
                {
                    index = i;
                    break;
                }
            }
            if (index > 0)
            {
                if (Knots.Select(ScaledPoint).Contains(CombinedKnotsCps[index - 1]))
                {

                    if (cp == 0)
                    {
                        return cp + 1;
                    }
                    else
                    {
                        return cp - 1;
                    }
                }
                else
                {
                    return cp + 1;
                }

            }
            else
            {
                return -1;
            }
        }
        /// <summary>
        /// Computes the handles around v1 in XY: both lie on a line through v1 parallel to v0-v2,
        /// and Tension is split in proportion to the chord lengths. With Tension 0.5, d01=1 and
        /// d12=3, fa=0.125 and fb=0.375, so the shorter side gets the shorter handle.
        /// </summary>
        private Vector3[] getControlPoints2D(Vector3 v0, Vector3 v1, Vector3 v2)
        {
            var d01 = Math.Sqrt(Math.Pow(v1.X - v0.X, 2) + Math.Pow(v1.Y - v0.Y, 2));
            var d12 = Math.Sqrt(Math.Pow(v2.X - v1.X, 2) + Math.Pow(v2.Y - v1.Y, 2));
            var fa = (Tension * d01) / (d01 + d12);
            var fb = Tension - fa;
            var p1 = new Vector3(v1.X + fa * (v0.X - v2.X), v1.Y + fa * (v0.Y - v2.Y), 0);
            var p2 = new Vector3(v1.X - fb * (v0.X - v2.X), v1.Y - fb * (v0.Y - v2.Y), 0);
            return new Vector3[] { p1, p2 };
        }
        /// <summary>
        /// MemberwiseClone copies references, so the three arrays are cloned to let the copy be
        /// edited independently; other reference members such as Breaks stay shared.
        /// </summary>
        public override Entity DeepCopy()
        {
            var s = (Spline)MemberwiseClone();
            s.Knots = (Vector3[])Knots.Clone();
            s.ControlPoints = (Vector3[])ControlPoints.Clone();
            s.CombinedKnotsCps = (Vector3[])CombinedKnotsCps.Clone();
            return s;
        }
        /// <summary>
        /// All three arrays move together, so no rebuild is needed and scaling already in the
        /// combined array is kept.
        /// </summary>
        public override void Move(Vector3 distance)
        {
            for (int i = 0; i < Knots.Length; i++)
            {
                Knots[i] += distance;
            }
            for (int i = 0; i < ControlPoints.Length; i++)
            {
                ControlPoints[i] += distance;
            }
            for (int i = 0; i < CombinedKnotsCps.Length; i++)
            {
                CombinedKnotsCps[i] += distance;
            }
        }
        /// <summary>
        /// Picks the handle nearest location, keeping the first on ties, and flattens every handle
        /// to Z=0 while scanning. The chosen handle moves in XY only, and then the combined array
        /// is rebuilt.
        /// </summary>
        public void MoveClosetControlPt(Vector3 distance, Vector3 location)
        {
            int IndexOfClosestCP = -1;
            double minDist = double.MaxValue;
            for (int i = 0; i < ControlPoints.Length; i++)
            {
                ControlPoints[i].Z = 0;
                var dist = Vector3.Distance(ControlPoints[i], location);
                if (dist < minDist)
                {
                    IndexOfClosestCP = i;
                    minDist = dist;
                }
            }
            if (IndexOfClosestCP > -1)
            {
                distance.Z = 0;
                ControlPoints[IndexOfClosestCP] += distance;
            }
            CreateCombinedKnotsCps();
        }

        /// <summary>
        /// Only interior knots are candidates, so the endpoints never move, and with fewer than
        /// three knots nothing moves. Clearing ControlPoints makes the rebuild derive fresh handles
        /// from the knots.
        /// </summary>
        public void MoveClosetInternalKnot(Vector3 distance, Vector3 location)
        {
            int IndexOfClosestKnot = -1;
            double minDist = double.MaxValue;
            location.Z = 0;
            for (int i = 1; i < Knots.Length - 1; i++)
            {
                Knots[i].Z = 0;
                var dist = Vector3.Distance(Knots[i], location);
                if (dist < minDist)
                {
                    IndexOfClosestKnot = i;
                    minDist = dist;
                }
            }
            if (IndexOfClosestKnot > -1)
            {
                distance.Z = 0;
                Knots[IndexOfClosestKnot] += distance;
                ControlPoints = new Vector3[0];
            }
            CreateCombinedKnotsCps();
        }

        /// <summary>
        /// With more than two handles, the partner across the same knot is moved by the opposite
        /// displacement. The first rebuild puts the moved handle into the combined array so
        /// FindIndexOfMirrorCP can find it by position; the second rebuild picks up the partner's
        /// move.
        /// </summary>
        public void MoveControlPoint(int cpIndex, Vector3 displacement)
        {
            ControlPoints[cpIndex] += displacement;
            if (ControlPoints.Length > 2)
            {
                CreateCombinedKnotsCps();
                int mirrorIndex = FindIndexOfMirrorCP(cpIndex);
                ControlPoints[mirrorIndex] -= displacement;
            }
            CreateCombinedKnotsCps();
        }

        /// <summary>
        /// Moves a knot by index together with handles (knotIndex-1)*2 and (knotIndex-1)*2+1, which
        /// for an interior knot are its incoming and outgoing handles; knot 0 moves alone.
        /// </summary>
        public void MoveClosetInternalKnot(int knotIndex, Vector3 displacement)
        {
            Knots[knotIndex] += displacement;
            if (knotIndex > 0 && (knotIndex - 1) * 2 < ControlPoints.Length)
            {
                ControlPoints[(knotIndex - 1) * 2] += displacement;
            }

            if (knotIndex > 0 && (knotIndex - 1) * 2 + 1 < ControlPoints.Length)
            {
                ControlPoints[(knotIndex - 1) * 2 + 1] += displacement;
            }


            CreateCombinedKnotsCps();
        }
        public override void Rotate(Vector3 rotateAbout, double degreeAngle)
        {
            for (int i = 0; i < Knots.Length; i++)
            {
                Knots[i] = RotatePoint2D(rotateAbout, Knots[i], degreeAngle);
            }

            for (int i = 0; i < ControlPoints.Length; i++)
            {
                ControlPoints[i] = RotatePoint2D(rotateAbout, ControlPoints[i], degreeAngle);
            }

            for (int i = 0; i < CombinedKnotsCps.Length; i++)
            {
                CombinedKnotsCps[i] = RotatePoint2D(rotateAbout, CombinedKnotsCps[i], degreeAngle);
            }
        }
        /// <summary>
        /// Each array is reversed on its own. Because every segment reads knot, cp, cp, knot, the
        /// reversed combined array keeps that layout.
        /// </summary>
        public void Reverse()
        {
            var newknots = new Vector3[Knots.Length];
            var newcps = new Vector3[ControlPoints.Length];
            var newCombinedKnotsCps = new Vector3[CombinedKnotsCps.Length];
            for (int i = 0; i < Knots.Length; i++)
            {
                newknots[i] = Knots[(Knots.Length) - i - 1];
            }
            for (int i = 0; i < ControlPoints.Length; i++)
            {
                newcps[i] = ControlPoints[(ControlPoints.Length) - i - 1];
            }
            for (int i = 0; i < CombinedKnotsCps.Length; i++)
            {
                newCombinedKnotsCps[i] = CombinedKnotsCps[(CombinedKnotsCps.Length) - i - 1];
            }

            Knots = newknots;
            ControlPoints = newcps;
            CombinedKnotsCps = newCombinedKnotsCps;
        }

        // https://en.wikipedia.org/wiki/B%C3%A9zier_curve#Cubic_B%C3%A9zier_curves
        // t is a parameter from 0 - 1 relative to the length of the cubic bezier curve
        public Vector3 SplineLineAtTime(double t)
        {
            if (t >= 0 && t <= 1)
            {
                // Only a single segment of exactly four combined points is evaluated; longer
                // splines throw, and Z is always 0.
                if (CombinedKnotsCps.Length == 4)
                {
                    int splineStart = 0;
                    // Cubic Bernstein weights: t=0 returns the first point, t=1 the last, and
                    // t=0.5 weights the four points 1/8, 3/8, 3/8, 1/8.
                    double x = (1 - t) * (1 - t) * (1 - t) * (CombinedKnotsCps[splineStart].X)
                        + (3 * (1 - t) * (1 - t) * t) * CombinedKnotsCps[splineStart + 1].X
                        + (3 * (1 - t) * t * t) * CombinedKnotsCps[splineStart + 2].X
                        + t * t * t * CombinedKnotsCps[splineStart + 3].X;
                    double y = (1 - t) * (1 - t) * (1 - t) * CombinedKnotsCps[splineStart].Y
                        + (3 * (1 - t) * (1 - t) * t) * CombinedKnotsCps[splineStart + 1].Y
                        + (3 * (1 - t) * t * t) * CombinedKnotsCps[splineStart + 2].Y
                        + t * t * t * CombinedKnotsCps[splineStart + 3].Y;

                    return new Vector3(x, y, 0);
                }
                else
                {
                    throw new ArgumentException("spline must have 2 knots and 2 control points");
                }

            }
            else
            {
                throw new ArgumentException("t value must be between 0 and 1");
            }
        }

    }
}
