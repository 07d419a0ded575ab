namespace IXRARIX.Common.Windows
{
    /// <summary>
    /// Window helpers: SetFormIcon comes from the copy in 017 (Common/Windows.cs, linked into this project).
    /// </summary>
    public class Windows : IXRARIX.CloudServices.Common.Windows
    {
    }
}
