/*
 * Holds a display label paired with a letter value and its integer ID.
 */
namespace IlluminanceSelection
{
    class Criteria
    {
        public string Label { get; set; }
        public string ValueLetter { get; set; }
        public int ValueID { get; set; }


    }
}
