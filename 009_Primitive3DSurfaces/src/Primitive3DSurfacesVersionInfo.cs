using System.Runtime.Versioning;
using System.Security;
using System.Reflection;

using System.Resources;
using Primitive3DSurfaces;

[assembly: AssemblyCompanyAttribute(Primitive3DSurfacesVersionInfo.PRIMITIVE3DSURFACES_COMPANY)]
[assembly: AssemblyProductAttribute(Primitive3DSurfacesVersionInfo.PRIMITIVE3DSURFACES_PROJECT_NAME + " v" + Primitive3DSurfacesVersionInfo.PRIMITIVE3DSURFACES_VERSION_STRING + ".216647 (Rev=" + Primitive3DSurfacesVersionInfo.PRIMITIVE3DSURFACES_VERSION_PUBLIC_REVISION_STRING + ")")]
[assembly: AssemblyTrademarkAttribute(Primitive3DSurfacesVersionInfo.PRIMITIVE3DSURFACES_TRADEMARK)]
[assembly: AssemblyCopyrightAttribute(Primitive3DSurfacesVersionInfo.PRIMITIVE3DSURFACES_COPYRIGHT)]
[assembly: AssemblyVersionAttribute(Primitive3DSurfacesVersionInfo.PRIMITIVE3DSURFACES_ASSEMBLY_VERSION)]
[assembly: AssemblyFileVersionAttribute(Primitive3DSurfacesVersionInfo.PRIMITIVE3DSURFACES_FILE_VERSION)]
[assembly: AssemblyInformationalVersionAttribute(Primitive3DSurfacesVersionInfo.PRIMITIVE3DSURFACES_FULL_VERSION_STRING)]

namespace Primitive3DSurfaces
{
	/// <summary>
	/// Every member is const because assembly attributes accept only constant expressions. Other
	/// assemblies compile these values into themselves, so they keep the old numbers until rebuilt.
	/// The product attribute above reads "Primitive3DSurfaces v1.3.216647 (Rev=116647h)", and its
	/// ".216647" is typed by hand. It equals the monotonic revision, 100000 + 116647, so it must be
	/// edited with the revision.
	/// </summary>
	public static class Primitive3DSurfacesVersionInfo
	{
		// Primitive3DSurfaces version (major, minor, and point identify the released/public version of Primitive3DSurfaces). This should form part of the filename/keyword of the packaged/release version.
		public const int PRIMITIVE3DSURFACES_VERSION_MAJOR = 1;
		public const int PRIMITIVE3DSURFACES_VERSION_MINOR = 3;
		/// <summary>
		/// A nonzero point value would not reach any string on its own, since the full version
		/// string hard-codes ".0.".
		/// </summary>
		public const int PRIMITIVE3DSURFACES_VERSION_POINT = 0;

		// Primitive3DSurfaces releases built from official source code commits always have a release tag applied.
		public const string PRIMITIVE3DSURFACES_VERSION_REVISION_CONTROL_SYSTEM = "hg";

		// This is defined by the revision number of the row in our version control system and holds the build number
		public const int PRIMITIVE3DSURFACES_VERSION_REVISION = 116647;

		// If builds are out of sync then fallback to monotonically increasing from a fixed point. Based from the Revision number.
		public const int PRIMITIVE3DSURFACES_VERSION_MONOTONIC_REVISION = 100000 + PRIMITIVE3DSURFACES_VERSION_REVISION;

		// Public facing revision iteration
		public const string PRIMITIVE3DSURFACES_VERSION_PUBLIC_REVISION_STRING = "116647h";

		// PRIMITIVE3DSURFACES_VERSION_RELEASE, if present, is a tag to identify this build's release/beta status. It should form part of the filename/keyword of the packaged/release version.
		public const string PRIMITIVE3DSURFACES_VERSION_RELEASE = "";

		 // PRIMITIVE3DSURFACES_VERSION_SUPPLEMENTAL is used for information and debugging purposes and is not appended to the filenames/keywords of packaged/release versions
		public const string PRIMITIVE3DSURFACES_VERSION_SUPPLEMENTAL = ""; 

		// Product version/release information for dialog window display.
		public const string PRIMITIVE3DSURFACES_VERSION_BRANCH = "Release_ProCalc_1.3.x";
		public const string PRIMITIVE3DSURFACES_VERSION_REPOSITORY = "https://repos.northwind.example/swmain";
		/// <summary>
		/// This matches the local changeset below. The two are separate literals, so a new build
		/// must update both.
		/// </summary>
		public const string PRIMITIVE3DSURFACES_VERSION_CHANGESET = "a653441fbb5e";
	
		// Support local (non-release/non-server) build.
		public const string PRIMITIVE3DSURFACES_VERSION_LOCAL_CHANGESET = "a653441fbb5e";
		/// <summary>
		/// This repeats the branch above and is kept in step by hand.
		/// </summary>
		public const string PRIMITIVE3DSURFACES_VERSION_LOCAL_BRANCH = "Release_ProCalc_1.3.x";

		// Full version string, <major.minor.point.revision><public revision suffix>
		// This does not form part of the release version string, but is a description of the product and its revision.
		public const string PRIMITIVE3DSURFACES_FULL_VERSION_STRING = PRIMITIVE3DSURFACES_VERSION_STRING + ".0." + PRIMITIVE3DSURFACES_VERSION_PUBLIC_REVISION_STRING;
	
		// Short version string, <major.minor>. This starts the download filename.
		public const string PRIMITIVE3DSURFACES_VERSION_STRING = "1.3";

		// Company name.
		public const string PRIMITIVE3DSURFACES_COMPANY = "Northwind Instruments Inc.";

		// Copyright year.
		public const string PRIMITIVE3DSURFACES_COPYRIGHT = "Copyright © 2019 Northwind Instruments Inc. All rights reserved.";

		// Registered trademark.
		public const string PRIMITIVE3DSURFACES_TRADEMARK = "Northwind® is a registered trademark of Contoso Group.";
		
		// The name of the Project these version information are relevant.
		public const string PRIMITIVE3DSURFACES_PROJECT_NAME = "Primitive3DSurfaces";

		// Used by .NET.
		public const string PRIMITIVE3DSURFACES_ASSEMBLY_VERSION = "1.3.0.0";

		/// <summary>
		/// The first three parts mirror major, minor and point, and the fourth is the revision
		/// number.
		/// </summary>
		public const string PRIMITIVE3DSURFACES_FILE_VERSION = "1.3.0.116647";
	}
}
