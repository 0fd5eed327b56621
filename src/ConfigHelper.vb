' Holds the shared AppCfg instance and builds the default settings: UTF-8 without BOM and a
' ChunkSize of 100.
Namespace Torlafen.Net
Module ConfigHelper
    Public AppCfg As ClsAppSettings

    Public Function CreateDefaultConfig() As ClsAppSettings
        Return New ClsAppSettings With {
            .DefaultEncoding = "UTF8",
            .ChunkSize = 100
        }
    End Function
End Module
End Namespace
