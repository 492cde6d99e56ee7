''' <summary>
''' Database kinds named by ParGen.cnf [CONN_SQL] TYPE: 0 Access, 1 SQL Server.
''' </summary>
Public Enum TipiDB As Byte
    _MsAccess = 0
    _MsSql = 1
End Enum
