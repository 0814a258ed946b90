' Stand-in for ADOX.Catalog, the COM class of Microsoft ADO Ext. for DDL and Security that creates
' Access (.mdb) files through the Jet engine. Jet is a Windows-only engine and no machine here has
' it, so Create always fails, and its callers report that through their own error paths.
' .db3 (SQLite) databases are the working path.
Public Class Catalog
    Public Function Create(ByVal ConnectString As String) As Object
        Throw New System.IO.FileNotFoundException("The Microsoft Jet database engine (ADOX / Microsoft.Jet.OLEDB.4.0) is not installed on this computer, so the Access database could not be created: " & ConnectString)
    End Function
End Class
