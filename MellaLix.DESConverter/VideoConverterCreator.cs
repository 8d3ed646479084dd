/*
 * Declares an empty creator class with only a parameterless constructor.
 */
namespace MellaLix.DESConverter
{
    public class VideoConverterCreator
    {
        public VideoConverterCreator()
        {
        }
    }
}
