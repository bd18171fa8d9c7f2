' Empty class, so any JSON object mapped to it keeps no data.
Namespace modWebServices
Public Class Metadata
End Class
End Namespace
