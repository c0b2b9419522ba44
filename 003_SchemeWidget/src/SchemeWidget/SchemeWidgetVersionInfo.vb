' Holds build identification for the widget as compile-time constants, declared Friend so that
' only code in this assembly can read them.
Namespace SchemeWidget
Public Module SchemeWidgetVersionInfo
    Friend Const SCHEMEWIDGET_VERSION_MAJOR = 1
    Friend Const SCHEMEWIDGET_VERSION_MINOR = 3
    Friend Const SCHEMEWIDGET_VERSION_POINT = 0
    Friend Const SCHEMEWIDGET_VERSION_REVISION_CONTROL_SYSTEM = "hg"
    Friend Const SCHEMEWIDGET_VERSION_REVISION = 116647
    Friend Const SCHEMEWIDGET_VERSION_MONOTONIC_REVISION = 216647
    Friend Const SCHEMEWIDGET_VERSION_PUBLIC_REVISION_STRING = "116647h"
    Friend Const SCHEMEWIDGET_VERSION_RELEASE = ""
    Friend Const SCHEMEWIDGET_VERSION_SUPPLEMENTAL = ""
    Friend Const SCHEMEWIDGET_VERSION_BRANCH = "Release_ProCalc_1.3.x"
    Friend Const SCHEMEWIDGET_VERSION_REPOSITORY = "https://repos.valnebex.com/swmain"
    Friend Const SCHEMEWIDGET_VERSION_CHANGESET = "a653441fbb5e"
    Friend Const SCHEMEWIDGET_VERSION_LOCAL_CHANGESET = "a653441fbb5e"
    Friend Const SCHEMEWIDGET_VERSION_LOCAL_BRANCH = "Release_ProCalc_1.3.x"


    ''' <summary>
    ''' The full string joins major, minor and point (1.3.0) with the public revision string
    ''' 116647h, so it must change whenever any of those constants changes.
    ''' </summary>
    Friend Const SCHEMEWIDGET_FULL_VERSION_STRING = "1.3.0.116647h"
    Friend Const SCHEMEWIDGET_VERSION_STRING = "1.3"
    Friend Const SCHEMEWIDGET_COMPANY = "Valnebex Motion Systems Ltd"
    Friend Const SCHEMEWIDGET_COPYRIGHT = "Copyright © 2019 Valnebex Motion Systems Ltd. All rights reserved."
    Friend Const SCHEMEWIDGET_TRADEMARK = "Valnebex® is a registered trademark of ZENRILIA Plc."
    Friend Const SCHEMEWIDGET_PROJECT_NAME = "SchemeWidget"
    ''' <summary>
    ''' The assembly version keeps zero as its fourth part, while the file version below carries the
    ''' numeric revision 116647 there.
    ''' </summary>
    Friend Const SCHEMEWIDGET_ASSEMBLY_VERSION = "1.3.0.0"
    Friend Const SCHEMEWIDGET_FILE_VERSION = "1.3.0.116647"
End Module
End Namespace
