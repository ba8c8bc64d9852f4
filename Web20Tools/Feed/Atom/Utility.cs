namespace Web20Tools.Feed.Atom
{
    /// <summary>
    /// Gives the text that goes into the feed for a media type, a link relation and a language.
    /// </summary>
    public static class Utility
    {
        public static string ParseMediaType(string mediaType)
        {
            return mediaType ?? DefaultValues.MediaType;
        }

        public static string ParseRelationship(string relationship)
        {
            return string.IsNullOrEmpty(relationship) ? DefaultValues.Relationship : relationship;
        }

        public static string ParseLanguage(string language)
        {
            return language ?? DefaultValues.Language;
        }
    }
}
