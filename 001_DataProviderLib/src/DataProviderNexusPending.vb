' Stands in for DataProviderNexus.vb until the live client joins the build (issue 7): no live trial opens yet.
Friend Class DataProviderNexus
    Inherits DataProviderC3D
    Sub New(ipaddress As String)
        MyBase.New(Nothing)
        Throw New NotSupportedException("Live trials are not in this build yet.")
    End Sub
End Class
