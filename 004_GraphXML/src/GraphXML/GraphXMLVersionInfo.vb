Option Strict On
Option Explicit On

Namespace GraphXML
''' <summary>
''' Build identity constants. The full and file version strings must match the major, minor, point
''' and revision values. For example, 1, 3, 0 and 116647 give "1.3.0.116647". The full string uses
''' the public revision string instead, giving "1.3.0.116647h".
''' </summary>
Public Module GraphXMLVersionInfo
    ''' <summary>
    ''' Major and minor together make up the short version string, so changing either one means
    ''' editing that string by hand; for example, 1 and 3 give "1.3".
    ''' </summary>
    Friend Const GRAPHXML_VERSION_MAJOR As Integer = 1
    Friend Const GRAPHXML_VERSION_MINOR As Integer = 3
    ''' <summary>
    ''' The point value is the third part of the assembly, file and full version strings.
    ''' </summary>
    Friend Const GRAPHXML_VERSION_POINT As Integer = 0
    Friend Const GRAPHXML_VERSION_REVISION_CONTROL_SYSTEM As String = "hg"
    ''' <summary>
    ''' The revision is the fourth part of the file version string and the numeric part of the
    ''' public revision string.
    ''' </summary>
    Friend Const GRAPHXML_VERSION_REVISION As Integer = 116647
    Friend Const GRAPHXML_VERSION_MONOTONIC_REVISION As Integer = 216647
    ''' <summary>
    ''' This string takes the place of the numeric revision only in the full version string, and its
    ''' digits should equal the revision value.
    ''' </summary>
    Friend Const GRAPHXML_VERSION_PUBLIC_REVISION_STRING As String = "116647h"
    Friend Const GRAPHXML_VERSION_RELEASE As String = ""
    Friend Const GRAPHXML_VERSION_SUPPLEMENTAL As String = ""
    Friend Const GRAPHXML_VERSION_BRANCH As String = "Release_ProCalc_1.3.x"
    Friend Const GRAPHXML_VERSION_REPOSITORY As String = "https://repos.valnebex.example/swmain"
    Friend Const GRAPHXML_VERSION_CHANGESET As String = "a653441fbb5e"
    Friend Const GRAPHXML_VERSION_LOCAL_CHANGESET As String = "a653441fbb5e"
    Friend Const GRAPHXML_VERSION_LOCAL_BRANCH As String = "Release_ProCalc_1.3.x"
    ''' <summary>
    ''' These strings are literals rather than being built from the numeric constants, so a change
    ''' to any part must be repeated here by hand.
    ''' </summary>
    Friend Const GRAPHXML_FULL_VERSION_STRING As String = "1.3.0.116647h"
    Friend Const GRAPHXML_VERSION_STRING As String = "1.3"
    Friend Const GRAPHXML_COMPANY As String = "Valnebex Motion Systems Ltd"
    Friend Const GRAPHXML_COPYRIGHT As String = "Copyright © 2019 Valnebex Motion Systems Ltd. All rights reserved."
    Friend Const GRAPHXML_TRADEMARK As String = "Valnebex® is a registered trademark of ZENRILIA Plc."
    Friend Const GRAPHXML_PROJECT_NAME As String = "GraphXML"
    Friend Const GRAPHXML_ASSEMBLY_VERSION As String = "1.3.0.0"
    Friend Const GRAPHXML_FILE_VERSION As String = "1.3.0.116647"
End Module
End Namespace
