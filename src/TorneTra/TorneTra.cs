/*
 * Declares an empty TorneTra class whose constructor does nothing.
 */
namespace TorneTra
{
    public class TorneTra
    {
        public TorneTra()
        {
        }
    }
}
