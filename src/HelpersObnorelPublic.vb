Public Class HelpersObnorelPublic

    Public Class Common

#Region "Methods"

        ''' <summary>
        ''' Each item stands between prefix and suffix, and the whole join does too, so an empty
        ''' list with quotes gives "''".
        ''' </summary>
        Public Shared Function ArrayToString(list As ArrayList, separator As String, Optional prefix As String = "", Optional suffix As String = "") As String
            Return prefix & String.Join(suffix & separator & prefix, list.ToArray) & suffix
        End Function

#End Region 'Methods

    End Class

    Public Class Data

#Region "Methods"

        ''' <summary>
        ''' AES with the SHA-256 of the key; the random IV leads the encrypted bytes.
        ''' </summary>
        Friend Shared Function Crypt(bytes As Byte(), key As String, encrypt As Boolean) As Byte()
            Using aes = Security.Cryptography.Aes.Create()
                aes.Key = Security.Cryptography.SHA256.Create().ComputeHash(Text.Encoding.UTF8.GetBytes(key & ""))
                If encrypt Then Return aes.IV.Concat(aes.CreateEncryptor().TransformFinalBlock(bytes, 0, bytes.Length)).ToArray
                aes.IV = bytes.Take(16).ToArray
                Return aes.CreateDecryptor().TransformFinalBlock(bytes, 16, bytes.Length - 16)
            End Using
        End Function

        Public Shared Function SerializeObject(obj As Object, compress As Boolean, key As String) As Byte()
            Dim ms As New IO.MemoryStream
            Dim target As IO.Stream = ms
            If compress Then target = New IO.Compression.GZipStream(ms, IO.Compression.CompressionMode.Compress)
            Call New Runtime.Serialization.Formatters.Binary.BinaryFormatter().Serialize(target, obj)
            target.Close()
            Return Crypt(ms.ToArray, key, True)
        End Function

        ''' <summary>
        ''' Throws when the key is wrong or the data is damaged.
        ''' </summary>
        Public Shared Function DeserializeObject(Of T)(bytes As Byte(), compress As Boolean, key As String) As T
            Dim source As IO.Stream = New IO.MemoryStream(Crypt(bytes, key, False))
            If compress Then source = New IO.Compression.GZipStream(source, IO.Compression.CompressionMode.Decompress)
            Return CType(New Runtime.Serialization.Formatters.Binary.BinaryFormatter().Deserialize(source), T)
        End Function

        ''' <summary>
        ''' One T a row; each column goes into the public field of the same name, where T has one.
        ''' </summary>
        Public Shared Function DataTableToList(Of T As New)(table As DataTable) As List(Of T)
            Dim list As New List(Of T)
            For Each row As DataRow In table.Rows
                Dim item As Object = New T
                For Each col As DataColumn In table.Columns
                    Dim field = GetType(T).GetField(col.ColumnName)
                    If field IsNot Nothing AndAlso Not IsDBNull(row(col)) Then field.SetValue(item, row(col))
                Next
                list.Add(CType(item, T))
            Next
            Return list
        End Function

#End Region 'Methods

    End Class

    Public Class HTTP

#Region "Enums"

        Public Enum ResponseType
            octet_stream
        End Enum

#End Region 'Enums

#Region "Methods"

        ''' <summary>
        ''' The bytes are the whole response, sent as an attachment; then the request ends.
        ''' Nothing as response means the current one.
        ''' </summary>
        Public Shared Sub ResponseBYTE(bytes As Byte(), fileName As String, type As ResponseType, response As System.Web.HttpResponse)
            If response Is Nothing Then response = System.Web.HttpContext.Current.Response
            response.Clear()
            response.ContentType = "application/" & Replace(type.ToString, "_", "-")
            response.AddHeader("Content-Disposition", "attachment; filename=" & fileName)
            response.BinaryWrite(bytes)
            response.End()
        End Sub

#End Region 'Methods

    End Class

    Public Class InOut

#Region "Methods"

        Public Shared Function StreamToByteArray(stream As IO.Stream, length As Long) As Byte()
            Return New IO.BinaryReader(stream).ReadBytes(CInt(length))
        End Function

#End Region 'Methods

    End Class

    Public Class Scripts

#Region "Methods"

        ''' <summary>
        ''' Registers the script on the current page to run at start-up, once per key.
        ''' </summary>
        Public Shared Sub RegStartupScript(script As String, key As String)
            Dim p = CType(System.Web.HttpContext.Current.Handler, System.Web.UI.Page)
            p.ClientScript.RegisterStartupScript(p.GetType, key, script, True)
        End Sub

#End Region 'Methods

    End Class

    Public Class SQL2

#Region "Fields"

        ''' <summary>
        ''' The site's connection string from web.config, read once.
        ''' </summary>
        Private Shared ReadOnly ConnectionString As String = Configuration.ConfigurationManager.ConnectionStrings("Autoprov").ConnectionString

#End Region 'Fields

#Region "Methods"

        Friend Shared Function OpenConnection() As MySqlConnection
            Dim con As New MySqlConnection(ConnectionString)
            con.Open()
            Return con
        End Function

        ''' <summary>
        ''' SELECT * FROM table, with WHERE and ORDER BY only where given. Values go in as
        ''' parameters named in where.
        ''' </summary>
        Public Shared Function SELECT_FROM_TABLE(table As String, where As String, orderBy As String, ParamArray parameters As MySqlParameter()) As DataTable
            Dim sql = "SELECT * FROM " & table
            If where > "" Then sql &= " WHERE " & where
            If orderBy > "" Then sql &= " ORDER BY " & orderBy
            Dim dt As New DataTable
            Using con = OpenConnection(), cmd As New MySqlCommand(sql, con)
                cmd.Parameters.AddRange(parameters)
                dt.Load(cmd.ExecuteReader())
            End Using
            Return dt
        End Function

#End Region 'Methods

    End Class

End Class
