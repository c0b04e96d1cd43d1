<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The running site (./site.sh test) and its database, as the tests reach them.
''' </summary>
Public Module TestSite

    Public Const Url As String = "http://127.0.0.1:8080/"

    Private ReadOnly ConnectionString As String = Configuration.ConfigurationManager.ConnectionStrings("Autoprov").ConnectionString

    ''' <summary>
    ''' Outside a web host, System.Web once loaded hides this process' config from
    ''' ConfigurationManager: the connection strings, App.dll's too, are read before that.
    ''' </summary>
    Sub New()
        HelpersObnorelPublic.SQL2.SELECT_FROM_TABLE("Schemes", "FALSE", "")
    End Sub

    Public Function Query(sql As String) As Object
        Using con As New MySqlConnector.MySqlConnection(ConnectionString),
              cmd As New MySqlConnector.MySqlCommand(sql, con)
            con.Open()
            Return cmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>
    ''' What the softphone sends: clearText encrypted with AES under the SHA-256 of the session ID,
    ''' the IV leading, in Base64 and escaped for the query.
    ''' </summary>
    Public Function ClientEncrypt(clearText As String, sessionID As String) As String
        Using aes = Security.Cryptography.Aes.Create()
            aes.Key = Security.Cryptography.SHA256.Create().ComputeHash(Text.Encoding.UTF8.GetBytes(sessionID))
            Dim bytes = Text.Encoding.UTF8.GetBytes(clearText)
            Return Uri.EscapeDataString(Convert.ToBase64String(aes.IV.Concat(aes.CreateEncryptor().TransformFinalBlock(bytes, 0, bytes.Length)).ToArray))
        End Using
    End Function

End Module
