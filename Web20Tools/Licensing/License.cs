using Web20Tools.Feed.Atom;

namespace Web20Tools.Licensing
{
    /// <summary>
    /// The library's own licence check: it holds no licence information, so the check refuses.
    /// </summary>
    public static class License
    {
        public static void LoadLicense()
        {
            AtomLicenseContext.LoadLicenseInfo(null, null);
        }
    }
}
