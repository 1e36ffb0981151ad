Option Strict Off
Option Explicit On

Namespace com.calvotro.www

    ' The completion delegates of the proxy's two events (Reference.vb), as the proxy generator emits them.
    Public Delegate Sub RegisterSoftwareCompletedEventHandler(ByVal sender As Object, ByVal e As RegisterSoftwareCompletedEventArgs)

    Public Delegate Sub RegisterSoftwareProductionCompletedEventHandler(ByVal sender As Object, ByVal e As RegisterSoftwareProductionCompletedEventArgs)

End Namespace
