Public Module SoftwareVersion
End Module
