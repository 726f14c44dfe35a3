' Saves and deletes CAI records and their comprobante ranges (cai_linea) through the connection
' and transaction that getConn and gettrn supply. Saving a line first saves its parent CAI when
' needed. Deleting a line logs it, then deletes the parent once no lines remain. Option Compare
' Text makes the EstadoFila checks case-insensitive.
Option Compare Text

#Region "Imports"

Imports MySql.Data.MySqlClient
Imports modEntities
Imports modFunciones
Imports modRecursos

#End Region


Public Class ClsCAI
    Inherits ClsMain

#Region "Propiedades"

    Private _cai As cai
    Public Property cai As cai
        Get
            ' Never returns Nothing: the first read creates a blank cai with id 0, which stays 0
            ' until it is saved.
            If _cai Is Nothing Then _cai = New cai
            Return _cai
        End Get
        Set(ByVal value As cai)
            _cai = value
        End Set
    End Property

    Private _cai_linea As cai_linea
    Public Property cai_linea As cai_linea
        Get
            If _cai_linea Is Nothing Then _cai_linea = New cai_linea
            Return _cai_linea
        End Get
        Set(ByVal value As cai_linea)
            _cai_linea = value
        End Set
    End Property
#End Region

#Region "Funciones y Procedimientos"

    Public Sub DeleteCaiLinea()

        ' A line with id 0 was never stored, so nothing is logged or deleted for it.
        If cai_linea.id > 0 Then
            Try

                With cai_linea
                    Dim strDetalle As String =
                    "El usuario: " & DirectCast(ClsVariablesSesion.Instancia.Usuario, entidad).nombre & " - " & DirectCast(ClsVariablesSesion.Instancia.Usuario, entidad).ApeyNom &
                    " eliminó el comprobante: " & .tipo_comprobante &
                    " - Desde: " & .nro_desde &
                    " - Hasta: " & .vNroHasta &
                    " - Del CAI: " & .Cai.nro


                    ' The log is written with the same connection and transaction before the
                    ' delete, so the log and the delete commit or roll back together.
                    Dim objLog As New log("ELIMINACION cai_linea", "cai_linea", strDetalle)
                    objLog.setAdicional("id", CStr(.id))
                    objLog.Insert(getConn, gettrn)

                    'cierra el conjunto para imposibilitar que se sigan usando los comprobantes del cai eliminado
                    .EstadoFila = "D"
                    .Delete(getConn, gettrn)

                    cai_linea.Cai.lstCaiLinea = Nothing
                    ' If the parent CAI has no lines left after this delete, it is deleted as
                    ' well.
                    If cai_linea.Cai.lstCaiLinea.Count = 0 Then
                        cai_linea.Cai.EstadoFila = "D"
                        cai_linea.Cai.Delete(getConn, gettrn)
                    End If

                End With
            Catch ex As Exception
                Throw ex
            End Try
        End If


    End Sub

    Public Sub InsertUpdateCaiLinea()

        Try
            With cai_linea

                ' The parent is saved first so that its id is available as the line's cai_id, and
                ' the same id is copied into this class's cai.
                If .Cai.id = 0 OrElse .Cai.EstadoFila = "U" Then
                    .cai_id = .Cai.InsertUpdate(getConn, gettrn)
                    Me.cai.id = .cai_id
                End If
                ' An id of 0 gives "N" (insert), and any positive id gives "U" (update).
                .EstadoFila = IIf(cai_linea.id > 0, "U", "N")
                .InsertUpdate(getConn, gettrn)
            End With

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Public Sub UpdateCai()

        Try
            With cai
                ' Sets the update state whatever EstadoFila held before the write.
                .EstadoFila = "U"
                .Update(getConn, gettrn)
            End With

        Catch ex As Exception
            Throw ex
        End Try

    End Sub

#End Region
End Class
