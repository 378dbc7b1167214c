''' <summary>
''' Helpers shared by CamSapIFace and CamSapSimulation.
''' </summary>
Public NotInheritable Class clsCom
    ''' <summary>
    ''' Replaces the placeholders of a configured path, such as %TEMP% or %USERPROFILE%, by the
    ''' values of those environment variables. Text without a placeholder comes back unchanged.
    ''' </summary>
    Public Shared Function PathReplacePlaceholder(ByVal strPath As String) As String
        Return Environment.ExpandEnvironmentVariables(strPath)
    End Function
End Class
