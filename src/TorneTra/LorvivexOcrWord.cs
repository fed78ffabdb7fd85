/*
 * Holds one recognized word and its bounding box as strings.
 */
namespace TorneTra
{
    public class LorvivexOcrWord
    {
        public string boundingBox { get; set; }
        public string text { get; set; }
    }
}
