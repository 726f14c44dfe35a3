' Stores CAI records and their cai_linea lines, passing Me.getConn and Me.gettrn to every insert,
' update and delete. Saving a line first saves its parent CAI when needed and copies back its id.
' Deleting a line logs it, then deletes the parent CAI once no lines remain.
Option Compare Text
Imports MySql.Data.MySqlClient
Imports modEntities
Public Class ClsCAI
    Inherits ClsMain
#Region "Propiedades"
    Private _cai As cai
    Property cai() As cai
        Get
            ' Created on first read, so the getter never returns Nothing, even after the setter is
            ' given Nothing.
            If _cai Is Nothing Then _cai = New cai
            Return _cai
        End Get
        Set(ByVal Value As cai)
            _cai = Value
        End Set
    End Property

    Private _cai_linea As cai_linea
    Property cai_linea() As cai_linea
        Get
            If _cai_linea Is Nothing Then _cai_linea = New cai_linea
            Return _cai_linea
        End Get
        Set(ByVal Value As cai_linea)
            _cai_linea = Value
        End Set
    End Property
#End Region
#Region "Metodos"
    Public Sub DeleteCaiLinea()
        ' A line with id 0 or below is skipped silently: nothing is logged or deleted.
        If cai_linea.id > 0 Then
            Try
                With cai_linea
                    ' The log entry is written before the delete and records the user, the number
                    ' range and the CAI number.
                    Dim msg As String = "El usuario: " & DirectCast(ClsVariablesSesion.Instancia.Usuario, entidad).nombre & " - " & DirectCast(ClsVariablesSesion.Instancia.Usuario, entidad).ApeyNom & " eliminó el comprobante: " & .tipo_comprobante & " - Desde: " & .nro_desde & " - Hasta: " & .vNroHasta & " - Del CAI: " & .Cai.nro
                    Dim lalog As New log("ELIMINACION cai_linea", "cai_linea", msg)
                    lalog.setAdicional("id", .id)
                    lalog.Insert(Me.getConn, Me.gettrn)
                    .EstadoFila = "D"
                    .Delete(Me.getConn, Me.gettrn)
                    cai_linea.Cai.lstCaiLinea = Nothing
                    ' When the list read after clearing has no items, the parent CAI is marked "D"
                    ' and deleted as well.
                    If cai_linea.Cai.lstCaiLinea.Count = 0 Then
                        cai_linea.Cai.EstadoFila = "D"
                        cai_linea.Cai.Delete(Me.getConn, Me.gettrn)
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
                ' A new CAI (id 0) or one marked "U" is saved first. Its returned id becomes the
                ' line's cai_id and cai.id, so the line is saved with that key.
                If .Cai.id = 0 OrElse .Cai.EstadoFila = "U" Then
                    .cai_id = .Cai.InsertUpdate(Me.getConn, Me.gettrn)
                    cai.id = .cai_id
                End If

                .EstadoFila = IIf(cai_linea.id > 0, "U", "N")
                .InsertUpdate(Me.getConn, Me.gettrn)
            End With
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    Public Sub UpdateCai()
        Try
            With cai
                ' The CAI is always marked "U" before saving, whatever its state was.
                .EstadoFila = "U"
                .Update(Me.getConn, Me.gettrn)
            End With
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
#End Region
End Class
