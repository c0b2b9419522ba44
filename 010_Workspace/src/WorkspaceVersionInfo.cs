/*
 * Holds the assembly's version, source-control and branding details as compile-time constants,
 * with no methods or state. Because they are const, each value is copied into any assembly that
 * references it when that assembly is compiled, so a change here only shows up there after a
 * rebuild.
 */
using System;

namespace Workspace
{
	/// <summary>
	/// Define the version information for the Workspace assembly.
	/// </summary>
	public static class WorkspaceVersionInfo
	{
		/// <summary>
		/// Major 1, minor 3 and point 0 reappear as literals in the full version, assembly version
		/// and file version strings below, so changing one means editing those strings by hand.
		/// </summary>
		public const int WORKSPACE_VERSION_MAJOR = 1;
		public const int WORKSPACE_VERSION_MINOR = 3;
		public const int WORKSPACE_VERSION_POINT = 0;
		public const string WORKSPACE_VERSION_REVISION_CONTROL_SYSTEM = "hg";
		public const int WORKSPACE_VERSION_REVISION = 116647;
		public const int WORKSPACE_VERSION_MONOTONIC_REVISION = 216647;
		public const string WORKSPACE_VERSION_PUBLIC_REVISION_STRING = "116647h";
		public const string WORKSPACE_VERSION_RELEASE = "";
		public const string WORKSPACE_VERSION_SUPPLEMENTAL = "";
		public const string WORKSPACE_VERSION_BRANCH = "Release_ProCalc_1.3.x";
		public const string WORKSPACE_VERSION_REPOSITORY = "https://repos.example/swmain";
		public const string WORKSPACE_VERSION_CHANGESET = "a653441fbb5e";
		public const string WORKSPACE_VERSION_LOCAL_CHANGESET = "a653441fbb5e";
		public const string WORKSPACE_VERSION_LOCAL_BRANCH = "Release_ProCalc_1.3.x";
		public const string WORKSPACE_FULL_VERSION_STRING = "1.3.0.116647h";
		public const string WORKSPACE_VERSION_STRING = "1.3";

		public const string WORKSPACE_COMPANY = "Contoso Corporation";
		public const string WORKSPACE_COPYRIGHT = "Copyright © 2019 Contoso Corporation. All rights reserved.";
		public const string WORKSPACE_TRADEMARK = "Contoso® is a registered trademark of Fabrikam Group.";

		// Visual Studio Version Information
		public const string WORKSPACE_PROJECT_NAME = "Workspace";
		/// <summary>
		/// The assembly version ends in 0, while the file version ends in the revision number
		/// 116647.
		/// </summary>
		public const string WORKSPACE_ASSEMBLY_VERSION = "1.3.0.0";
		public const string WORKSPACE_FILE_VERSION = "1.3.0.116647";
	}
}
