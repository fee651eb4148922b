' Part of the stand-in data service: turns the SQL Server forms that the program sends into SQLite's, and no more.
Imports System.Text.RegularExpressions

Public Module SqlServerDialect
    Private Const Opciones As RegexOptions = RegexOptions.IgnoreCase Or RegexOptions.Singleline
    Private ReadOnly DropSiExiste As New Regex("IF\s+EXISTS\s*\(\s*SELECT\s+1\s+FROM\s+sys\.objects\s+WHERE\s+OBJECT_ID\s*=\s*OBJECT_ID\s*\(\s*N'[^']*'\s*\)\s+AND\s+type\s*=\s*\(\s*N'U'\s*\)\s*\)\s*DROP\s+TABLE", Opciones)
    Private ReadOnly InicioSentencia As New Regex("\G(SELECT|INSERT|CREATE|DROP)\b", Opciones)
    Private ReadOnly SelectInto As New Regex("^\s*SELECT\s+(.*?)\s+INTO\s+(temp\.\w+)\s+(FROM\b.*)$", Opciones)
    ' replicate( ... ) with its balanced parentheses, followed by a string '+'.
    Private ReadOnly ReplicateMas As New Regex("(\breplicate\s*\((?>[^()]+|\((?<n>)|\)(?<-n>))*(?(n)(?!))\))\s*\+", Opciones)

    Public Function ASqlite(ByVal sql As String) As String
        sql = DropSiExiste.Replace(sql, "DROP TABLE IF EXISTS")
        sql = Regex.Replace(sql, "(\w+\.)?\[dbo\]\.\[(\w+)\]", "$2", Opciones)
        sql = Regex.Replace(sql, "\b\w+\.dbo\.", "", Opciones)
        sql = Regex.Replace(sql, "\s+COLLATE\s+\w+", "", Opciones)
        sql = Regex.Replace(sql, "#(\w+)", "temp.$1")
        sql = Regex.Replace(sql, "\b(\w+)\s*=\s*(CASE\b.*?\bEND)\b", "$2 AS $1", Opciones)
        sql = Regex.Replace(sql, "\bLEN\s*\(", "length(", Opciones)
        sql = ReplicateMas.Replace(sql, "$1||")
        Return String.Join(";" & vbLf, Sentencias(sql).Select(Function(s) SelectInto.Replace(s, "CREATE TABLE $2 AS SELECT $1 $3")))
    End Function

    ' Splits a batch at SELECT, INSERT, CREATE and DROP outside parentheses and quotes.
    Private Function Sentencias(ByVal sql As String) As List(Of String)
        Dim lista As New List(Of String)
        Dim profundidad As Integer = 0
        Dim inicio As Integer = 0
        Dim enCadena As Boolean = False
        For i As Integer = 0 To sql.Length - 1
            Select Case sql(i)
                Case "'"c
                    enCadena = Not enCadena
                Case "("c
                    If Not enCadena Then profundidad += 1
                Case ")"c
                    If Not enCadena Then profundidad -= 1
                Case Else
                    ' Only SELECT, INSERT, CREATE and DROP start a new statement here, so an
                    ' UPDATE or DELETE stays joined to the statement before it, where SQL Server
                    ' would run it as a statement of its own.
                    If Not enCadena AndAlso profundidad = 0 AndAlso i > inicio AndAlso Not (Char.IsLetterOrDigit(sql(i - 1)) Or sql(i - 1) = "_"c) AndAlso InicioSentencia.IsMatch(sql, i) Then
                        lista.Add(sql.Substring(inicio, i - inicio))
                        inicio = i
                    End If
            End Select
        Next
        lista.Add(sql.Substring(inicio))
        Return lista.FindAll(Function(s) s.Trim() <> "")
    End Function
End Module
