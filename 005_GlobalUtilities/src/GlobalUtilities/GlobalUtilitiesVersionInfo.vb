' Version, branch, revision-control and legal-notice constants for the library. They are declared
' Friend, so only code inside this assembly can read them.
Namespace GlobalUtilities
Public Module GlobalUtilitiesVersionInfo

    Friend Const GLOBALUTILITIES_VERSION_MAJOR As Integer = 1
    Friend Const GLOBALUTILITIES_VERSION_MINOR As Integer = 3
    Friend Const GLOBALUTILITIES_VERSION_POINT As Integer = 0
    Friend Const GLOBALUTILITIES_VERSION_REVISION_CONTROL_SYSTEM As String = "hg"
    Friend Const GLOBALUTILITIES_VERSION_REVISION As Integer = 116647
    Friend Const GLOBALUTILITIES_VERSION_MONOTONIC_REVISION As Integer = 216647
    Friend Const GLOBALUTILITIES_VERSION_PUBLIC_REVISION_STRING As String = "116647h"
    Friend Const GLOBALUTILITIES_VERSION_RELEASE As String = ""
    Friend Const GLOBALUTILITIES_VERSION_SUPPLEMENTAL As String = ""
    Friend Const GLOBALUTILITIES_VERSION_BRANCH As String = "Release_ProCalc_1.3.x"
    Friend Const GLOBALUTILITIES_VERSION_REPOSITORY As String = "https://repos.example/swmain"
    Friend Const GLOBALUTILITIES_VERSION_CHANGESET As String = "a653441fbb5e"
    Friend Const GLOBALUTILITIES_VERSION_LOCAL_CHANGESET As String = "a653441fbb5e"
    Friend Const GLOBALUTILITIES_VERSION_LOCAL_BRANCH As String = "Release_ProCalc_1.3.x"
    ''' <summary>
    ''' Joins major, minor and point with the public revision string: 1, 3, 0 and "116647h" give
    ''' "1.3.0.116647h".
    ''' </summary>
    Friend Const GLOBALUTILITIES_FULL_VERSION_STRING As String = "1.3.0.116647h"
    ''' <summary>
    ''' Short form holding only major and minor, so 1 and 3 give "1.3".
    ''' </summary>
    Friend Const GLOBALUTILITIES_VERSION_STRING As String = "1.3"
    Friend Const GLOBALUTILITIES_COMPANY As String = "Example Systems Ltd"
    Friend Const GLOBALUTILITIES_COPYRIGHT As String = "Copyright © 2019 Example Systems Ltd. All rights reserved."
    Friend Const GLOBALUTILITIES_TRADEMARK As String = "Example® is a registered trademark of Example Holdings Plc."
    Friend Const GLOBALUTILITIES_PROJECT_NAME As String = "GlobalUtilities"
    Friend Const GLOBALUTILITIES_ASSEMBLY_VERSION As String = "1.3.0.0"
    Friend Const GLOBALUTILITIES_FILE_VERSION As String = "1.3.0.116647"

End Module
End Namespace
