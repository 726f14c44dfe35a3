Imports MySql.Data.MySqlClient

''' <summary>Una tabla de la base de datos.</summary>
Public Class dbTABLES
    Public Property name As String

    Public Shared Function FillList() As List(Of dbTABLES)
        Dim l As New List(Of dbTABLES)
        Using cmd As New MySqlCommand("SELECT table_name FROM information_schema.tables WHERE table_schema = DATABASE()", ClsVariablesSesion.Instancia.getConn)
            cmd.Transaction = ClsVariablesSesion.Instancia.getTrnActiva
            Using rd = cmd.ExecuteReader
                While rd.Read
                    l.Add(New dbTABLES With {.name = rd.GetString(0)})
                End While
            End Using
        End Using
        Return l
    End Function
End Class

''' <summary>Las columnas de la base de datos y sus valores por defecto.</summary>
Public Class dbCOLUMNS
    ''' <summary>El valor que tiene una columna sin dato del tipo dado (1900-01-01, 0, "", False).</summary>
    Public Shared Function getDefaultValue(tipo As Type) As Object
        If tipo Is GetType(String) Then Return ""
        If tipo Is GetType(Date) Then Return #1/1/1900#
        If tipo.IsValueType Then Return Activator.CreateInstance(tipo)
        Return Nothing
    End Function
End Class
