/*
 * Exposes settable paths for project data, product, temp and submittal files, both per project and
 * shared.
 */
namespace IXRARIX.Project
{
    public interface IProjectFolders
    {
        string ProjectDataPath { get; set; }
        string ProjectProductsPath { get; set; }
        string CommonApplicationPath { get; set; }
        string CommonProductsPath { get; set; }
        string ProjectTempPath { get; set; }
        string ProjectSubmittalPath { get; set; }
        string CommonSubmittalPath { get; set; }
    }
}
