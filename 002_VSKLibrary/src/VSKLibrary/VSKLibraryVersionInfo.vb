' Holds build-time constants that describe the library: numeric version parts, revision-control
' identifiers and branch, and the text used for assembly attributes. Every constant is Friend, so
' only code inside this assembly can read them. The string constants repeat the numeric parts as
' literals, so a change to a number has to be copied by hand into each string that contains it.
Namespace VSKLibrary

    ''' <summary>
    ''' Version Information constants for the VSKLibrary.
    ''' </summary>
    Public Module VSKLibraryVersionInfo
        Friend Const VSKLIBRARY_VERSION_MAJOR As Integer = 1
        Friend Const VSKLIBRARY_VERSION_MINOR As Integer = 3
        Friend Const VSKLIBRARY_VERSION_POINT As Integer = 0
        Friend Const VSKLIBRARY_VERSION_REVISION_CONTROL_SYSTEM As String = "hg"
        Friend Const VSKLIBRARY_VERSION_REVISION As Integer = 116647
        Friend Const VSKLIBRARY_VERSION_MONOTONIC_REVISION As Integer = 216647
        Friend Const VSKLIBRARY_VERSION_PUBLIC_REVISION_STRING As String = "116647h"
        Friend Const VSKLIBRARY_VERSION_RELEASE As String = ""
        Friend Const VSKLIBRARY_VERSION_SUPPLEMENTAL As String = ""

        Friend Const VSKLIBRARY_VERSION_BRANCH As String = "Release_ProCalc_1.3.x"
        Friend Const VSKLIBRARY_VERSION_REPOSITORY As String = "https://repos.valnebex.example/swmain"
        Friend Const VSKLIBRARY_VERSION_CHANGESET As String = "a653441fbb5e"

        ' Local version info
        Friend Const VSKLIBRARY_VERSION_LOCAL_CHANGESET As String = "a653441fbb5e"
        Friend Const VSKLIBRARY_VERSION_LOCAL_BRANCH As String = "Release_ProCalc_1.3.x"

        ''' <summary>
        ''' Made of major.minor.point followed by the public revision string, for example 1.3.0 plus
        ''' 116647h.
        ''' </summary>
        Friend Const VSKLIBRARY_FULL_VERSION_STRING As String = "1.3.0.116647h"


        Friend Const VSKLIBRARY_VERSION_STRING As String = "1.3"
        Friend Const VSKLIBRARY_COMPANY As String = "Valnebex Motion Systems Ltd"
        Friend Const VSKLIBRARY_COPYRIGHT As String = "Copyright © 2019 Valnebex Motion Systems Ltd. All rights reserved."
        Friend Const VSKLIBRARY_TRADEMARK As String = "Valnebex® is a registered trademark of ZENRILIA Plc."
        Friend Const VSKLIBRARY_PROJECT_NAME As String = "VSKLibrary"

        ''' <summary>
        ''' The assembly version ends in zero, while the file version below ends in the revision
        ''' number 116647.
        ''' </summary>
        Friend Const VSKLIBRARY_ASSEMBLY_VERSION As String = "1.3.0.0"
        Friend Const VSKLIBRARY_FILE_VERSION As String = "1.3.0.116647"
    End Module

End Namespace
