''' <summary>
''' Settings of the running program that the main window hands to its child screens, the batch
''' data logger and the report tool.
''' </summary>
Public Class GlobalVar

    ''' <summary>The kind of program that runs the screens.</summary>
    Public Enum Type
        ResearchType
        ProductionType
        Batch_VB
        BioSetup
        LIMS
        Report
    End Enum

    Public MellaViaType As Type = Type.ResearchType
    Public SecurityEnabled As Boolean = False
    Public UserGroup As String = ""
    Public UserName As String = ""
    Public SysCulture As System.Globalization.CultureInfo = System.Globalization.CultureInfo.CurrentCulture

End Class
