/*
 * Enumerates filter choices: borders, dilation, erosion, HitAndMiss3x3 and sharpen.
 */
namespace TorneTra.enums
{
    public enum Filtros
    {
        AñadirBordes,
        Dilacion,
        Erosion,
        HitAndMiss3x3,
        Sharpen,
    }
}
