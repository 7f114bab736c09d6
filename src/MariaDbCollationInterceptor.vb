Imports MySql.Data.MySqlClient

''' <summary>
''' Named in the TerminalHRConnection string: MySql.Data 6.9.5 cannot read MariaDB's own collation list
''' (NULL ids, charset utf8mb3), so its "SHOW COLLATION" is answered with a list it reads.
''' </summary>
Public Class MariaDbCollationInterceptor
    Inherits BaseCommandInterceptor

    Public Overrides Function ExecuteReader(sql As String, behavior As CommandBehavior, ByRef returnValue As MySqlDataReader) As Boolean
        If sql <> "SHOW COLLATION" Then Return False
        returnValue = New MySqlCommand("SELECT ID AS id, REPLACE(CHARACTER_SET_NAME,'utf8mb3','utf8') AS charset FROM information_schema.COLLATIONS WHERE ID IS NOT NULL", ActiveConnection).ExecuteReader(behavior)
        Return True
    End Function
End Class
