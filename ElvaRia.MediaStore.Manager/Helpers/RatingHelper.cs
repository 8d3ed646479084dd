/*
 * Converts between numeric rating ids 1 to 7 and their short text labels, and the two methods undo
 * each other over that range.
 */
namespace ElvaRia.MediaStore.Manager.Helpers
{
    public static class RatingHelper
    {
        public static string GetRatingLabel(int ratingId)
        {
            switch (ratingId)
            {
                case 1:
                    return "E";
                case 2:
                    return "G";
                case 3:
                    return "PG";
                case 4:
                    return "M";
                case 5:
                    return "MA";
                case 6:
                    return "R";
                case 7:
                    return "Unrated";
                // Any id outside 1 to 7, including 0 or a negative, falls back to "G", so passing
                // the result to GetRatingId gives 2 rather than the original id.
                default:
                    return "G";
            }
        }

        public static int GetRatingId(string ratingLabel)
        {
            switch (ratingLabel)
            {
                case "E":
                    return 1;
                case "G":
                    return 2;
                case "PG":
                    return 3;
                case "M":
                    return 4;
                case "MA":
                    return 5;
                case "R":
                    return 6;
                case "Unrated":
                    return 7;
                // Matching is exact and case-sensitive, so "pg", null or any unlisted text all
                // yield 2.
                default:
                    return 2;
            }
        }
    }
}
