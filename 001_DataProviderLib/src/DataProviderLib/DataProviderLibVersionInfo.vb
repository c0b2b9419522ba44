' Collects the library's build identity as compile-time constants in one module. Every member is
' Friend, so only code in this assembly can read them, and being Const their values are built into
' each place that uses them rather than looked up at run time.
Namespace Global.DataProviderLib
Public Module DataProviderLibVersionInfo
	Friend Const DATAPROVIDERLIB_VERSION_MAJOR As Integer = 1
	Friend Const DATAPROVIDERLIB_VERSION_MINOR As Integer = 3
	Friend Const DATAPROVIDERLIB_VERSION_POINT As Integer = 0
	Friend Const DATAPROVIDERLIB_VERSION_REVISION_CONTROL_SYSTEM As String = "hg"
	Friend Const DATAPROVIDERLIB_VERSION_REVISION As Integer = 116647
	Friend Const DATAPROVIDERLIB_VERSION_MONOTONIC_REVISION As Integer = 216647
	Friend Const DATAPROVIDERLIB_VERSION_PUBLIC_REVISION_STRING As String = "116647h"
	Friend Const DATAPROVIDERLIB_VERSION_RELEASE As String = ""
	Friend Const DATAPROVIDERLIB_VERSION_SUPPLEMENTAL As String = ""
	Friend Const DATAPROVIDERLIB_VERSION_BRANCH As String = "Release_ProCalc_1.3.x"
	Friend Const DATAPROVIDERLIB_VERSION_REPOSITORY As String = "https://repos.valnebex.example/swmain"
	Friend Const DATAPROVIDERLIB_VERSION_CHANGESET As String = "a653441fbb5e"
	Friend Const DATAPROVIDERLIB_VERSION_LOCAL_CHANGESET As String = "a653441fbb5e"
	Friend Const DATAPROVIDERLIB_VERSION_LOCAL_BRANCH As String = "Release_ProCalc_1.3.x"
	''' <summary>
	''' Joins major, minor and point with the public revision string: 1, 3, 0 and 116647h give
	''' 1.3.0.116647h.
	''' </summary>
	Friend Const DATAPROVIDERLIB_FULL_VERSION_STRING As String = "1.3.0.116647h"
	Friend Const DATAPROVIDERLIB_VERSION_STRING As String = "1.3"
	Friend Const DATAPROVIDERLIB_COMPANY As String = "Valnebex Motion Systems Ltd"
	Friend Const DATAPROVIDERLIB_COPYRIGHT As String = "Copyright © 2019 Valnebex Motion Systems Ltd. All rights reserved."
	Friend Const DATAPROVIDERLIB_TRADEMARK As String = "Valnebex® is a registered trademark of ZENRILIA Plc."
	Friend Const DATAPROVIDERLIB_PROJECT_NAME As String = "DataProviderLib"
	Friend Const DATAPROVIDERLIB_ASSEMBLY_VERSION As String = "1.3.0.0"
	''' <summary>
	''' Unlike the assembly version above, whose fourth part stays 0, this puts the numeric revision
	''' last: 1.3.0.116647.
	''' </summary>
	Friend Const DATAPROVIDERLIB_FILE_VERSION As String = "1.3.0.116647"
End Module
End Namespace
