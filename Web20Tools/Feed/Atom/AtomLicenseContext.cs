using System;
using Web20Tools.ExceptionFramework;

namespace Web20Tools.Feed.Atom
{
    /// <summary>
    /// Loads the licence information that the samples call for before using the library.
    /// </summary>
    public static class AtomLicenseContext
    {
        /// <summary>
        /// Checks the licence key of its owner. Blank information raises
        /// InvalidLicenseInfoException; no key is issued with this library, so every other key
        /// raises InvalidLicenseException.
        /// </summary>
        public static void LoadLicenseInfo(string licenseKey, string licenseOwner)
        {
            if (String.IsNullOrEmpty(licenseKey) || licenseKey.Trim().Length == 0
                || String.IsNullOrEmpty(licenseOwner) || licenseOwner.Trim().Length == 0)
            {
                throw new InvalidLicenseInfoException("The licence key and the licence owner must be given.");
            }
            throw new InvalidLicenseException("The licence key given for '" + licenseOwner + "' is not valid.");
        }
    }
}
