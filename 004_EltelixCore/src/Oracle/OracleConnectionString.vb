' Declares an Oracle connection string type that inherits everything from
' Connections.ConnectionString and adds no members.
Namespace Oracle
Public Class OracleConnectionString
  Inherits Connections.ConnectionString

End Class
End Namespace
