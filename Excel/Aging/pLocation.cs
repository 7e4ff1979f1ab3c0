/*
 * Pairs a location number with an amount, as ClientRecords.pl stores.
 */
namespace Excel.Aging
{
    public class pLocation
    {
        public int loc { get; set; }
        public double amt { get; set; }
    }
}
