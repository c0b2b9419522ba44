' Declares an empty public class with no members or state.
Option Strict On
Option Explicit On

Public Class GraphXMLLayout
End Class
