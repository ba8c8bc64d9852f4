using System;

namespace Web20Tools.ExceptionFramework
{
    /// <summary>The licence key was checked and does not hold.</summary>
    [Serializable]
    public class InvalidLicenseException : Exception
    {
        public InvalidLicenseException(string message) : base(message)
        {
        }
    }

    /// <summary>The licence information (key or owner) is missing.</summary>
    [Serializable]
    public class InvalidLicenseInfoException : Exception
    {
        public InvalidLicenseInfoException(string message) : base(message)
        {
        }
    }

    /// <summary>A feature that the licence does not cover was asked for.</summary>
    [Serializable]
    public class RestrictedFeatureException : Exception
    {
        public RestrictedFeatureException(string message) : base(message)
        {
        }
    }
}
