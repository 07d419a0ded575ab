/*
 * Stores and returns the last chosen product document for each catalog.
 */
namespace IXRARIX.BaseDesigner.Products {
    public interface IPDFSelectionLogger {
        ProductWebDocument GetLastSelection(string catalog);
        void SaveSelection(string catalog, ProductWebDocument doc);
    }
}
