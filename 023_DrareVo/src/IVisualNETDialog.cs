using System; // Guid
using System.Runtime.InteropServices;

namespace DrareVo
{
    [GuidAttribute("49244753-21C3-41F8-8C23-58921FF49AD2")]
    public interface IVisualNETDialog
    { // COM requires an interface for marshalling
        /// <summary>
        /// OwnerHwnd defaults to 0, which shows the dialog without a parent.
        /// </summary>
        VisualNetDialogResult ShowDialog(VisualNetDialogType dialogType, int OwnerHwnd = 0);

        // PROPERTIES
        string Filter { get; set; }
        int FilterIndex { get; set; }
        string Filename { get; set; }
        string InitialDirectory { get; set; }
        string DefaultExtension { get; set; }
        string Title { get; set; }
        bool CheckIfFileExists { get; set; }
        bool CheckIfPathExists { get; set; }
        bool WarnIfFileAlreadyExists { get; set; }
    }

    // These are my custom enums, so that I don't expose the underlying C# dialog names or interface anywhere.
    [GuidAttribute("49244753-B113-46B0-848E-9206860679F8")]
    public enum VisualNetDialogType
    {
        /// <summary>
        /// Explicit values fix the numbers that COM callers pass in.
        /// </summary>
        Open = 0,
        Save = 1
    };

    [GuidAttribute("49244753-2548-4471-9F71-C27D4A90DADB")]
    public enum VisualNetDialogResult
    {
        /// <summary>
        /// Zero is ErrorUnknown, so a result left at its default never reads as Ok.
        /// </summary>
        ErrorUnknown = 0,
        Ok = 1,
        Cancel = 2
    };
}
