/*
 * Holds compile-time version, build-source and legal-notice constants for GraphPage in one static
 * class of literals. Nothing is computed at run time. The only derived value is the full version
 * string, which is built from two other constants.
 */
namespace GraphPage
{
    #region VERSION INFORMATION
    public static class GraphPageVersionInfo
    {
        /// <summary>
        /// Major, minor and point (1.3.0) repeat the leading parts of the version strings below,
        /// but they are separate literals, so each one must be kept in step by hand.
        /// </summary>
        public const int GRAPHPAGE_VERSION_MAJOR                        = 1;
        public const int GRAPHPAGE_VERSION_MINOR                        = 3;
        public const int GRAPHPAGE_VERSION_POINT                        = 0;
        public const string GRAPHPAGE_VERSION_REVISION_CONTROL_SYSTEM   = @"hg";
        public const int GRAPHPAGE_VERSION_REVISION                     = 116647;
        public const int GRAPHPAGE_VERSION_MONOTONIC_REVISION           = 216647;
        public const string GRAPHPAGE_VERSION_PUBLIC_REVISION_STRING    = @"116647h";
        public const string GRAPHPAGE_VERSION_RELEASE                   = @"";
        public const string GRAPHPAGE_VERSION_SUPPLEMENTAL              = @"";
        public const string GRAPHPAGE_VERSION_BRANCH                    = @"Release_ProCalc_1.3.x";
        public const string GRAPHPAGE_VERSION_REPOSITORY                = @"https://repos.valnebex.example/swmain";
        public const string GRAPHPAGE_VERSION_CHANGESET                 = @"a653441fbb5e";
        public const string GRAPHPAGE_VERSION_LOCAL_CHANGESET           = @"a653441fbb5e";
        public const string GRAPHPAGE_VERSION_LOCAL_BRANCH              = @"Release_ProCalc_1.3.x";

        // The next few just use other generated strings to make up longer strings in one place only.
        public const string GRAPHPAGE_FULL_VERSION_STRING               = GRAPHPAGE_VERSION_STRING + ".0." + GRAPHPAGE_VERSION_PUBLIC_REVISION_STRING;
        /// <summary>
        /// This is declared after the full version string that uses it, but C# resolves constants
        /// regardless of order. That string therefore becomes "1.3" + ".0." + "116647h", giving
        /// "1.3.0.116647h".
        /// </summary>
        public const string GRAPHPAGE_VERSION_STRING                    = @"1.3";
        public const string GRAPHPAGE_COMPANY                           = @"Valnebex Motion Systems Ltd";
        public const string GRAPHPAGE_COPYRIGHT                         = @"Copyright © 2019 Valnebex Motion Systems Ltd. All rights reserved.";
        public const string GRAPHPAGE_TRADEMARK                         = @"Valnebex® is a registered trademark of Northwind Holdings.";
        public const string GRAPHPAGE_PROJECT_NAME                      = @"GraphPage";
        public const string GRAPHPAGE_ASSEMBLY_VERSION                  = @"1.3.0.0";
        /// <summary>
        /// The fourth part carries the revision number 116647, while the assembly version above
        /// ends in 0.
        /// </summary>
        public const string GRAPHPAGE_FILE_VERSION                      = @"1.3.0.116647";
    }
    #endregion
}
