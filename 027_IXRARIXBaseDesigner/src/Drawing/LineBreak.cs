namespace IXRARIX.BaseDesigner.Drawing
{
    /// <summary>
    /// Describes a gap cut into one segment of a polyline.
    /// </summary>
    public struct LineBreak
    {
        public int Segment; //segment of polyline
        public double Time;    //time of start of break (progress percentage)
        public double Width;  //width of break

        public LineBreak(int segment, double time, double size)
        {
            Segment = segment;
            Time = time;
            Width = size;
        }
    }

}
