/*
 * Holds a range's address and the number of rows it covers.
 */
namespace Prilelia.Excelerator.Types.Metadata
{
    public class RangeDetailsDTO
    {
        public string Address { get; set; }

        public int RowCount { get; set; }


    }
}
